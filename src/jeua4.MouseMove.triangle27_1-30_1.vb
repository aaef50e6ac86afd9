' Lets the user drag each triangle picture control with its own mouse-move handler, and every
' handler follows the same pattern. Each handler first brings its piece to the front. Then, while
' the button argument is 1 and the shared _mouseDown flag is True, it converts the screen pointer
' position into Panel1 client coordinates and places the piece's top-left corner there. When the
' piece's Top or Left is 1 or less, the handler moves it one pixel inward along that axis on each
' event, and the other axis still follows the pointer. The handlers write to the shared fields
' formNewPos, formPos and MouseCurrentPos, so those fields describe whichever piece moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    'Déclaration des variables

    ''' <summary>
    ''' Drags triangle27_1. All eighteen handlers share the position fields declared above; an
    ''' edge step continues from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle27_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_1.MouseMoveEvent
        ' This runs before either check, so any move event over the piece brings it to the front
        ' of its siblings, even when no button is pressed.
        triangle27_1.BringToFront()
        ' The button argument must equal exactly 1; for any other value the handler ends after
        ' bringing the piece forward.
        If e.button = 1 Then
            ' Both conditions are required: if the button argument is 1 but _mouseDown is False,
            ' the piece comes forward but does not move.
            If _mouseDown = True Then
                ' The top test comes first, so at the top-left corner this branch wins: X keeps
                ' following the pointer and only Y is pushed back. A piece counts as at the top
                ' once its Top is at most one pixel below Panel1's top.
                If triangle27_1.Top <= 1 Then 'Au plafond
                    ' MousePosition is in screen coordinates, and PointToClient turns it into
                    ' Panel1 client coordinates. The result becomes the Location with no offset
                    ' for where the piece was grabbed, so the piece's top-left corner jumps to the
                    ' pointer tip.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the pointer and steps down one pixel from the piece's
                    ' own Top on each move event. Example: with the piece at (200, 0) and
                    ' the pointer at (230, 0), the new location is (230, 1).
                    formNewPos.Y = triangle27_1.Top + 1
                    triangle27_1.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by every handler in this class, so
                    ' after this line they describe triangle27_1 until another piece moves.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_1.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' Mirror of the top case: X steps right one pixel from the piece's own Left on each
                    ' event while Y tracks the pointer. Example: with the piece at (1, 300) and
                    ' the pointer at (0, 320), the new location is (2, 320).
                    formNewPos.X = triangle27_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In this branch both coordinates come from the pointer, so dragging past
                    ' Panel1's top or left edge can leave Top or Left at 1 or below, even
                    ' negative. The next event is then handled by an edge branch.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch calls the form's Refresh, which repaints the form and its
                    ' child controls after each step; the edge branches do not call it.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle27_2 in the same way as triangle27_1. Every statement names triangle27_2
    ''' directly instead of using sender, so a change to the pattern has to be repeated in each
    ''' handler to keep the pieces consistent.
    ''' </summary>
    Private Sub triangle27_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_2.MouseMoveEvent
        triangle27_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece above the panel moves back one pixel per event. For example, Top = -3
                ' becomes -2, -1, 0, 1 and then 2; at that point Top is above 1 and the pointer
                ' controls both axes again.
                If triangle27_2.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_2.Top + 1
                    triangle27_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_2.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' The step starts from the piece's own Left, not from the pointer. With the
                    ' pointer held at X = 0, the piece still moves right one pixel per event until
                    ' Left reaches 2.
                    formNewPos.X = triangle27_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates are taken from the same PointToClient result, so X and Y
                    ' always come from a single pointer reading.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle27_3 with the same three placements as the other handlers: top edge, left
    ''' edge, or following the pointer.
    ''' </summary>
    Private Sub triangle27_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_3.MouseMoveEvent
        triangle27_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top is checked before Left, so a corner takes several events to clear. From (0,
                ' 0) with the pointer at (0, 60), the piece goes to (0, 1), then (0, 2), and only
                ' then does the left branch give (1, 60).
                If triangle27_3.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_3.Top + 1
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_3.Left <= 1 Then 'A gauche
                    ' The pointer is read here too, even though only its Y is used. X comes from
                    ' the piece's Left.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = triangle27_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint happens once per free-move event, so a fast drag repaints the
                    ' whole form many times per second.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle27_4. Edge branches step one pixel from its own Top or Left, as
    ''' in triangle27_1.
    ''' </summary>
    Private Sub triangle27_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_4.MouseMoveEvent
        ' This call runs on every move event, including when triangle27_4 is already the
        ' front-most control.
        triangle27_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The margin includes 1: a Top of exactly 1 still takes this branch, so the
                ' smallest Top it can leave is 2.
                If triangle27_4.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_4.Top + 1
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_4.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' For example, Left = 1 and Top = 50 with the pointer at (-20, 80) gives (2,
                    ' 80). On the next event Left = 2, so the piece follows the pointer again and
                    ' can go back to a negative X.
                    formNewPos.X = triangle27_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reached only when Top and Left are both above 1, which means the piece is at
                    ' least two pixels inside both edges.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle27_5 with the shared edge handling: on each event the piece either follows the
    ''' pointer or moves one pixel away from Panel1's top or left edge.
    ''' </summary>
    Private Sub triangle27_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_5.MouseMoveEvent
        triangle27_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A fast upward drag in the free branch can put the piece at, for example, Top =
                ' -40. This branch then needs 42 move events to bring it to Top = 2, one pixel
                ' each.
                If triangle27_5.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_5.Top + 1
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_5.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' Y still follows the pointer here, so while the piece is moving back from the
                    ' left edge it can slide up or down freely.
                    formNewPos.X = triangle27_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Outside both margins there is no clamping, so nothing stops the piece at the
                    ' right or bottom of Panel1 either.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle27_6 with the common pattern, reading the pointer and updating the shared drag
    ''' fields on each qualifying event.
    ''' </summary>
    Private Sub triangle27_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_6.MouseMoveEvent
        triangle27_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A Top of 1 or less sends the piece into this branch even when Left is also 1 or
                ' less; the left correction waits until Top is above 1.
                If triangle27_6.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' Y comes from the piece and X from the pointer, so at the top edge the piece
                    ' slides sideways under the pointer and moves down one pixel at a time.
                    formNewPos.Y = triangle27_6.Top + 1
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle27_6.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = triangle27_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The new location is built in the shared formNewPos and then assigned to
                    ' Location, so the piece takes the pointer coordinates exactly as read.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle27_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle28_1 using the same branches and the same one-pixel margin as the triangle27
    ''' handlers.
    ''' </summary>
    Private Sub triangle28_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_1.MouseMoveEvent
        triangle28_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top here is the piece's current position from the previous event, not the
                ' pointer, so the edge test depends on where the piece is, not where the pointer
                ' is.
                If triangle28_1.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_1.Top + 1
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos stores the pointer even in this branch, where the piece's Y
                    ' did not follow it, so it can differ from the piece's location.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_1.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' Left is read before Location is changed, so Left = 0 gives X = 1 on this
                    ' event.
                    formNewPos.X = triangle28_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle28_2 in the same way as the other pieces.
    ''' </summary>
    Private Sub triangle28_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_2.MouseMoveEvent
        triangle28_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The top branch is only entered after the button and flag checks, so a piece left
                ' above the panel stays there until a drag moves it again.
                If triangle28_2.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_2.Top + 1
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_2.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' Each event adds exactly one pixel, so how fast the piece moves away from the
                    ' left edge depends on how often move events arrive, not on how far the
                    ' pointer moves.
                    formNewPos.X = triangle28_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The free branch writes both fields of formNewPos, so nothing is left over
                    ' from whichever piece last used it.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle28_3; apart from the control name, it matches the triangle27_1 handler line
    ''' for line.
    ''' </summary>
    Private Sub triangle28_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_3.MouseMoveEvent
        triangle28_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Once Top has reached 2 through this branch, the next event uses the pointer's Y
                ' again. If the pointer is still above the panel, the piece goes back above it and
                ' this branch repeats.
                If triangle28_3.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_3.Top + 1
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_3.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' With Top above 1 and Left at most 1, only X is corrected; Y is copied from
                    ' the pointer without any check.
                    formNewPos.X = triangle28_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh is called after the shared fields are updated, so the repaint
                    ' happens with the state already changed.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle28_4, using the shared drag state and the same edge rules as the other
    ''' handlers.
    ''' </summary>
    Private Sub triangle28_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_4.MouseMoveEvent
        triangle28_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: the piece is at (100, 1) and the pointer is at (130, -5). Top = 1 takes
                ' this branch, giving (130, 2), and the pointer's negative Y is ignored on this
                ' event.
                If triangle28_4.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_4.Top + 1
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_4.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' Example: the piece is at (-8, 90) and the pointer is at (-30, 95). Left = -8
                    ' takes this branch, giving (-7, 95), so the piece moves one pixel back toward
                    ' the panel.
                    formNewPos.X = triangle28_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' When the pointer is well inside Panel1, this branch runs on every event, and
                    ' the piece's top-left corner stays on the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle28_5. It shares formNewPos with every other piece; its edge
    ''' steps start from its own Top or Left.
    ''' </summary>
    Private Sub triangle28_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_5.MouseMoveEvent
        ' This runs before the button checks, so even hovering brings triangle28_5 to the front.
        triangle28_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The top edge takes priority over the left edge here, as in every handler in this
                ' class.
                If triangle28_5.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_5.Top + 1
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_5.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' The inward step uses triangle28_5's own Left, so it does not depend on any
                    ' other piece's last placement stored in formNewPos.
                    formNewPos.X = triangle28_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' A new pointer reading is taken in each branch rather than once before the
                    ' If, so every branch works from the current screen position.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle28_6 with the common top, left or free placement.
    ''' </summary>
    Private Sub triangle28_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle28_6.MouseMoveEvent
        triangle28_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The test uses Top after the previous event's placement, so one free-branch move
                ' to Top = 0 is corrected on the next event to Top = 1, then to 2.
                If triangle28_6.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle28_6.Top + 1
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle28_6.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' Example: Left = 0 and the pointer is at (5, 200). The piece goes to (1, 200)
                    ' even though the pointer is already inside, because the test uses the piece's
                    ' Left.
                    formNewPos.X = triangle28_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle28_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The edge branches do not call Refresh, so a piece moving back from an edge
                    ' is redrawn only through the move itself.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle29_1, with the same one-pixel margin and inward step as the other pieces.
    ''' </summary>
    Private Sub triangle29_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_1.MouseMoveEvent
        triangle29_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Only the piece's position decides which branch runs, so the same pointer
                ' position can give different placements depending on where the piece was.
                If triangle29_1.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_1.Top + 1
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_1.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' X and Y come from different sources here: X from the piece and Y from the
                    ' pointer.
                    formNewPos.X = triangle29_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This branch is taken only when Top and Left are both at least 2.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle29_2; it follows the triangle27_1 pattern exactly.
    ''' </summary>
    Private Sub triangle29_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_2.MouseMoveEvent
        triangle29_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Both edge branches can run on consecutive events. A piece at (-1, -1) takes the
                ' top branch until Top reaches 2, and then the left branch until Left reaches 2.
                If triangle29_2.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_2.Top + 1
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_2.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = triangle29_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    ' The pointer is stored even though the piece's X did not follow it.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint covers the whole form, not just Panel1 or the moved piece.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle29_3 with the shared drag pattern and shared position fields.
    ''' </summary>
    Private Sub triangle29_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_3.MouseMoveEvent
        triangle29_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' At the top edge, horizontal movement is still smooth because X follows the
                ' pointer, while vertical movement is limited to one pixel per event.
                If triangle29_3.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_3.Top + 1
                    triangle29_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_3.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' With Left = 1 this gives 2, which is just past the margin, so the free
                    ' branch handles the next event.
                    formNewPos.X = triangle29_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer coordinates are used without limits, so the piece can leave
                    ' Panel1's visible area toward the right or bottom.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle29_4. It uses the same one-pixel margin against Panel1's top and left
    ''' edges as triangle27_1.
    ''' </summary>
    Private Sub triangle29_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_4.MouseMoveEvent
        ' This runs on every move event over triangle29_4, whatever the button argument is.
        triangle29_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: Top = 0 and Left = 0 with the pointer at (300, 300). This branch gives
                ' (300, 1), so the piece leaves the corner horizontally at once.
                If triangle29_4.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_4.Top + 1
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_4.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' This is reached only when Top is above 1, so a piece in the top-left corner
                    ' never takes this branch first.
                    formNewPos.X = triangle29_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reached once Top and Left are both 2 or more; the piece's corner then
                    ' follows the pointer exactly.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle29_5 with the same checks as the other handlers: bring to front, button
    ''' argument 1, _mouseDown True.
    ''' </summary>
    Private Sub triangle29_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_5.MouseMoveEvent
        triangle29_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Each edge correction moves the piece by one pixel per event, never more, even if
                ' the piece is far outside the panel.
                If triangle29_5.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_5.Top + 1
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_5.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' For example, Left = -2 gives -1, then 0, 1 and 2 over four events.
                    formNewPos.X = triangle29_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in the other handlers, Refresh is reached only when the piece follows the
                    ' pointer on both axes.
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle29_6 with the common pattern.
    ''' </summary>
    Private Sub triangle29_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle29_6.MouseMoveEvent
        triangle29_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A Top of 1 or less takes this branch whatever the pointer's Y is, so pointer
                ' movement downward is ignored until the piece has moved back past the margin.
                If triangle29_6.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle29_6.Top + 1
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle29_6.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' The pointer's X is ignored in this branch, so dragging right has no effect
                    ' until Left is at least 2.
                    formNewPos.X = triangle29_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' If the pointer is outside Panel1, the coordinates can be negative or beyond
                    ' its size, and they are used without change.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle29_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle30_1, the last piece here, with the same branches as triangle27_1.
    ''' </summary>
    Private Sub triangle30_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle30_1.MouseMoveEvent
        triangle30_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Example: the piece is at (50, 1) and the pointer is at (80, 40). The result is
                ' (80, 2) rather than (80, 40), because this branch ignores the pointer's Y.
                If triangle30_1.Top <= 1 Then 'Au plafond
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle30_1.Top + 1
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle30_1.Left <= 1 Then 'A gauche
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    ' Example: Left = 1, Top = 120, with the pointer at (10, 130). The result is
                    ' (2, 130), and the next event will place the piece at the pointer.
                    formNewPos.X = triangle30_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both axes follow the pointer, which is the normal drag behaviour once the
                    ' piece is clear of both edges.
                    MouseNewPos = Panel1.PointToClient(MousePosition())
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle30_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints the form after triangle30_1 has been placed at the pointer.
                    Refresh()
                End If
            End If
        End If
    End Sub

End Class
