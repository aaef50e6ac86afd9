' Lets the user drag triangle pieces, each an AxTransPicture ActiveX control, by following the
' pointer while the left button is held. Every handler has the same shape. It raises its piece to
' the front, requires button value 1 and the form-level _mouseDown flag, then picks one of three
' placements from the piece's current Top and Left. Pointer positions are read from
' Control.MousePosition and mapped into Panel1's client coordinates, and they pass through the
' shared fields MouseNewPos and formNewPos before reaching the piece's Location. All handlers
' write the same four form-level fields, so after any move those fields describe whichever piece
' moved most recently, and none of these handlers sets _mouseDown.
Imports System.Windows.Forms

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drag handler for triangle8_2. It moves the piece only when the event reports button 1 and
    ''' _mouseDown is True. The raise to the front comes before both tests, so it runs on every
    ''' pointer move over the piece, pressed or not.
    ''' </summary>
    Private Sub triangle8_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_2.MouseMoveEvent
        triangle8_2.BringToFront()
        ' e.button is an integer from the ActiveX event in which buttons are combined as bits.
        ' Only the exact value 1 passes, so a combined value such as 3 skips the move entirely.
        If e.button = 1 Then
            ' _mouseDown is only read here. A move that reports button 1 while the flag is False
            ' leaves the piece where it is.
            If _mouseDown = True Then
                ' The piece's Top is compared with the top of Panel1 plus one pixel. Because this
                ' test comes first, a piece meeting both the top and left conditions gets only the
                ' Y nudge, and its X still follows the pointer.
                If triangle8_2.Top <= 1 Then
                    ' Control.MousePosition is read at this moment rather than taken from the
                    ' event arguments, and converted from screen to Panel1 coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X still comes straight from the pointer, so while the piece is held at the
                    ' top edge it slides sideways with the pointer.
                    formNewPos.X = MouseNewPos.X
                    ' Y does not come from the pointer: it is 1 more than the piece's own Top.
                    ' For example, with the piece at Top 0 and the pointer at (300, 2),
                    ' the piece goes to (300, 1), and each further event while this test holds
                    ' adds another 1.
                    formNewPos.Y = triangle8_2.Top + 1
                    ' Location is relative to the piece's parent container, while the values come
                    ' from Panel1's client area. The two agree when the piece's parent is Panel1.
                    triangle8_2.Location = formNewPos
                    ' formPos and MouseCurrentPos are overwritten by every branch of every handler
                    ' here. They therefore hold the last placement and pointer point, whichever
                    ' piece produced them.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached only when the top test has failed. The piece's Left is
                    ' compared with Panel1's left edge plus one pixel in the same way.
                    If triangle8_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' This mirrors the top-edge case: Y follows the pointer and X is 1 more
                        ' than the piece's own Left. For example, with the piece at Left 1 and the
                        ' pointer at (0, 200), the piece goes to (2, 200).
                        formNewPos.X = triangle8_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        ' Unlike the free-drag branch, neither edge branch calls Me.Refresh after
                        ' moving the piece.
                        triangle8_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' In a free drag the piece's Location becomes the pointer's position in
                        ' Panel1 as it is, with no offset for the point where the piece was
                        ' grabbed.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh invalidates the form and its children and repaints them at once.
                        ' During a free drag this happens on every mouse-move event.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same drag rules for triangle8_3. A drag toward the top runs like this: from Top 5 with the
    ''' pointer at Y 0, the free branch sets Top to 0. The next events see Top &lt;= 1 and set it to
    ''' 1, then 2. At Top 2 the test fails, and the free branch again copies the pointer's Y.
    ''' </summary>
    Private Sub triangle8_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_3.MouseMoveEvent
        triangle8_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The test is inclusive and has no lower bound, so a negative Top also takes this
                ' branch. For example, Top -10 climbs back by 1 per event and reaches 2 after 12
                ' events.
                If triangle8_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_3.Top + 1
                    triangle8_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Left gets the same inclusive, unbounded test, so Left -3 moves to -2. This
                    ' test is made only after Top has been found greater than 1.
                    If triangle8_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Among these handlers, only this free-drag path forces a repaint.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Applies the same drag rules to triangle8_4. An edge nudge here continues from the piece's
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle8_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_4.MouseMoveEvent
        ' BringToFront runs before the button test, so merely hovering over triangle8_4 lifts it
        ' above its siblings in the parent's z-order.
        triangle8_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' With triangle8_4 at (1, 1) both edge tests would pass, but only this one runs. A
                ' pointer at (50, 0) gives (50, 2).
                If triangle8_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_4.Top + 1
                    triangle8_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left is read from the control at this moment. At Left 0 with the pointer
                        ' at (0, 80), the piece goes to (1, 80).
                        formNewPos.X = triangle8_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle8_5, with the same logic as the other triangle handlers. A change
    ''' to the edge rules has to be repeated in each of them for the pieces to behave alike.
    ''' </summary>
    Private Sub triangle8_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_5.MouseMoveEvent
        triangle8_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top is the piece's current position. This branch is therefore decided by where
                ' the previous event placed the piece, not by where the pointer is now.
                If triangle8_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_5.Top + 1
                    triangle8_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' MousePosition is in screen coordinates, and PointToClient subtracts
                        ' Panel1's screen origin. With Panel1's client area at screen (200, 100),
                        ' a pointer at (260, 150) becomes (60, 50).
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle8_6. In each branch formNewPos must be filled before it is copied
    ''' into Location and formPos, because the assignments take whatever the shared field holds.
    ''' </summary>
    Private Sub triangle8_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_6.MouseMoveEvent
        triangle8_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle8_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' At the top edge, Top 1 with the pointer at (120, -4) gives (120, 2). The
                    ' next event then uses the free branch.
                    formNewPos.Y = triangle8_6.Top + 1
                    triangle8_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle8_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle9_1, with the same three-way choice: a top-edge nudge, a left-edge
    ''' nudge, or a free placement at the pointer.
    ''' </summary>
    Private Sub triangle9_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_1.MouseMoveEvent
        triangle9_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece at Top 1 and Left 0 falls here, and this event does not nudge its Left.
                ' Left is considered only once Top exceeds 1.
                If triangle9_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_1.Top + 1
                    triangle9_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The nudge is relative to the piece, not the pointer. Two events at Left
                        ' 0 give 1 and then 2, however far left the pointer goes.
                        formNewPos.X = triangle9_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_2. It moves only when button value 1 and _mouseDown are both
    ''' present; otherwise it just raises the piece.
    ''' </summary>
    Private Sub triangle9_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_2.MouseMoveEvent
        triangle9_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle9_2.Top <= 1 Then
                    ' The branch was chosen from the piece's old Top, but the point used for
                    ' placement is the pointer's position read now.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_2.Top + 1
                    triangle9_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' With Top 40, Left 1 and the pointer at (-6, 90), the piece goes to (2,
                        ' 90).
                        formNewPos.X = triangle9_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle9_3, with the same edge and free-drag rules and the same shared
    ''' fields.
    ''' </summary>
    Private Sub triangle9_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_3.MouseMoveEvent
        triangle9_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A Top of exactly 1 still counts as at the edge, so a piece at Top 1 is pushed to
                ' 2 by the next event.
                If triangle9_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_3.Top + 1
                    triangle9_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh runs after Location is assigned, so the repaint already shows
                        ' the piece in its new place.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle9_4, with the same three placements.
    ''' </summary>
    Private Sub triangle9_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_4.MouseMoveEvent
        triangle9_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle9_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event adds exactly 1, however far the pointer moved. A fast drag past
                    ' the top edge is held to single-pixel steps until Top reaches 2.
                    formNewPos.Y = triangle9_4.Top + 1
                    triangle9_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle9_5. Its placements are written into the same form-level fields as
    ''' every other piece's.
    ''' </summary>
    Private Sub triangle9_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_5.MouseMoveEvent
        triangle9_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle9_5.Top <= 1 Then
                    ' The pointer is read separately in each branch. Every branch uses the same
                    ' Panel1-relative conversion, so the three placements share one coordinate
                    ' space.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_5.Top + 1
                    triangle9_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle9_6, with the same rules. Its top test comes first, so a piece in
    ''' the top-left corner is handled as being at the top edge.
    ''' </summary>
    Private Sub triangle9_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_6.MouseMoveEvent
        triangle9_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle9_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_6.Top + 1
                    ' The new point goes to the control and to the shared formPos field. The two
                    ' stay equal until another handler overwrites formPos.
                    triangle9_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle9_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle10_1. If button value 1 or _mouseDown is missing, the only effect
    ''' is the raise to the front.
    ''' </summary>
    Private Sub triangle10_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_1.MouseMoveEvent
        triangle10_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle10_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows by one from the piece's own Top, so Top 0 becomes 1 no matter where
                    ' the pointer's Y lies.
                    formNewPos.Y = triangle10_1.Top + 1
                    triangle10_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rules to triangle10_2. An edge nudge continues from the piece's own
    ''' position.
    ''' </summary>
    Private Sub triangle10_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_2.MouseMoveEvent
        ' Runs first for triangle10_2, on every move event, whether a button is pressed or not.
        triangle10_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle10_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_2.Top + 1
                    triangle10_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle10_3. Both nested flags must hold before any of the three
    ''' placements is considered.
    ''' </summary>
    Private Sub triangle10_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_3.MouseMoveEvent
        triangle10_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle10_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With Top -2 and the pointer at (30, -40), the piece goes to (30, -1). It
                    ' stays above the panel's visible top until further events lift it.
                    formNewPos.Y = triangle10_3.Top + 1
                    triangle10_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_4, with the same three-way placement by the piece's current Top
    ''' and Left.
    ''' </summary>
    Private Sub triangle10_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_4.MouseMoveEvent
        triangle10_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle10_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_4.Top + 1
                    triangle10_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This test is reached only with Top of 2 or more, so it governs pieces
                    ' pressed against the left edge but clear of the top.
                    If triangle10_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Drag handler for triangle10_5, with the same rules and shared fields as the others.
    ''' </summary>
    Private Sub triangle10_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_5.MouseMoveEvent
        triangle10_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle10_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_5.Top + 1
                    triangle10_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_5.Location = formNewPos
                        formPos = formNewPos
                        ' MouseCurrentPos receives the Panel1-relative pointer point, not the
                        ' screen value from MousePosition.
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle10_6. Its edge branches move the piece without an explicit repaint,
    ''' and its free branch repaints the form.
    ''' </summary>
    Private Sub triangle10_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_6.MouseMoveEvent
        triangle10_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle10_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_6.Top + 1
                    triangle10_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' With Left 1 and the pointer at (-20, 60), the piece goes to (2, 60). At
                        ' Left 2 the next event follows the pointer again.
                        formNewPos.X = triangle10_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle10_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Drag handler for triangle11_1, applying the same button, flag and edge tests to this piece.
    ''' </summary>
    Private Sub triangle11_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_1.MouseMoveEvent
        triangle11_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_1.Top + 1
                    triangle11_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle11_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle11_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle11_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle11_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the whole form, not only triangle11_1, so the cost
                        ' grows with the number of controls on the form.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag rules to triangle11_2. The edge tests compare against Panel1's top
    ''' and left edges plus one pixel, as in the other handlers.
    ''' </summary>
    Private Sub triangle11_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_2.MouseMoveEvent
        ' Lifts triangle11_2 to the top of its parent's z-order on every move, before the button
        ' test.
        triangle11_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_2.Top + 1
                    triangle11_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle11_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle11_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle11_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle11_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' As in the other handlers, only the free placement ends with a forced
                        ' repaint of the form.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

End Class
