' Lets the user drag nineteen pieces (the triangleN_M controls) around the form, with one
' MouseMoveEvent handler per piece and the same three-way rule in each. Each handler first raises
' its piece. It then acts only when the event reports button value 1 and the form field _mouseDown
' is True; these handlers read that flag but never set it. The pointer is read from
' Control.MousePosition and converted to Panel1 client coordinates. Away from the edges the piece
' is placed at the pointer. When its Top or Left is 1 or less, it is moved off that edge one pixel
' per event instead. Every handler writes the same formNewPos, formPos and MouseCurrentPos fields,
' so those hold the values of whichever piece moved last.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    'gestion drag and drop des formes
    Private Sub triangle4_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle4_6.MouseMoveEvent
        ' Runs on every move event over the piece, before any button test, so merely hovering
        ' already raises the piece above any overlapping sibling controls.
        triangle4_6.BringToFront()
        If e.button = 1 Then 'si clic gauche
            ' Both tests must pass. With the button held but _mouseDown False, the piece is raised
            ' and otherwise left where it is.
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle4_6.Top <= 1 Then
                    ' The pointer is read at handler time in screen coordinates, and PointToClient
                    ' shifts it by Panel1's screen origin. Example: origin at screen (100, 50) and
                    ' pointer at (400, 300) give (300, 250).
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is the piece's own Top plus one, not the pointer's Y. Example: the piece
                    ' at (300, 0) and pointer at (310, 0) give Location (310, 1). Each further
                    ' move event here adds one more pixel. This continues
                    ' while Top stays at or below 1, then the free branch takes over.
                    formNewPos.Y = triangle4_6.Top + 1
                    ' Location is assigned once, after both coordinates of formNewPos are filled,
                    ' so the piece moves in a single step per event rather than once per axis.
                    triangle4_6.Location = formNewPos
                    ' formPos and MouseCurrentPos are shared by every piece handler, so after this
                    ' event they describe this piece until another piece moves.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle4_6.Left <= 1 Then
                    ' Left edge branch, the mirror of the top one. Y follows the pointer and X is
                    ' the piece's own Left plus one. Example: the piece at (0, 200) and pointer at (0,
                    ' 230) give Location (1, 230), then (2, …) on the next event while Left stays
                    ' at or below 1.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle4_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    ' Reached only when Top and Left are both above 1. The piece's top-left corner
                    ' is put exactly on the pointer, so a grab point 20 pixels right and 15 down
                    ' inside the piece is not kept, and the piece jumps by (20, 15) on the first
                    ' move.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle4_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this free branch repaints the whole form. The two edge branches move
                    ' the piece without calling Refresh.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle5_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_1.MouseMoveEvent
        ' Raised on every move event, as in the other handlers, so the last piece hovered or
        ' dragged ends up on top of the stack.
        triangle5_1.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle5_1.Top <= 1 Then
                    ' Top is tested before Left, so a piece at (0, 0) with the pointer at X 0 goes
                    ' to (0, 1), then (0, 2). Only after that does the left branch start raising
                    ' X.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes from the piece itself, so vertical pointer motion is ignored here.
                    ' Example: Top -5 becomes -4, -3 and so on, and seven events are needed to
                    ' reach Top 2 and leave this branch.
                    formNewPos.Y = triangle5_1.Top + 1
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle5_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left rises by exactly one per event whatever the pointer's X does, even
                    ' while the pointer keeps moving further left.
                    formNewPos.X = triangle5_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' A pointer dragged above Panel1 gives a negative Y here, for example -10. The
                    ' piece is then placed at Y -10, and the next event falls into the top branch,
                    ' which sets -9.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle4_6. It writes to the same shared position fields.
    ''' </summary>
    Private Sub triangle5_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_2.MouseMoveEvent
        triangle5_2.BringToFront()
        If e.button = 1 Then 'si clic gauche
            ' _mouseDown is one form-wide flag, not per piece, so its state governs all nineteen
            ' handlers at once.
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle5_2.Top <= 1 Then
                    ' The position comes from Control.MousePosition rather than from e. The
                    ' handler uses e only for its button value.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A Top of exactly 1 still matches, so a piece resting at Y 1 moves to Y 2 on
                    ' one event and then leaves this branch.
                    formNewPos.Y = triangle5_2.Top + 1
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle5_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: a piece at Left -3 with the pointer at Panel1 Y 120 is placed at
                    ' (-2, 120). Four more events bring Left to 2.
                    formNewPos.X = triangle5_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Control.Refresh invalidates the form and its children and repaints them at
                    ' once, so each free move costs a full synchronous redraw.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle5_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_3.MouseMoveEvent
        ' BringToFront moves the control to the front of its parent's Controls collection, so
        ' every move event over a piece reorders that collection.
        triangle5_3.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle5_3.Top <= 1 Then
                    ' The pointer is measured against Panel1's client area, while Location is
                    ' measured against the piece's parent. The two agree when that parent is
                    ' Panel1 or shares its origin.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (50, 1) and pointer at (80, 40) give Location (80, 2). On
                    ' the next event Top is 2, so the free branch snaps the piece to (80, 40).
                    formNewPos.Y = triangle5_3.Top + 1
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle5_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: piece at (0, 60) with the pointer at (-15, 90) gives (1, 90). The
                    ' negative pointer X plays no part here.
                    formNewPos.X = triangle5_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    ' Once an edge branch has moved the piece past 1, this branch puts its corner
                    ' back on the pointer. The piece can therefore jump by whatever gap built up
                    ' while it crept one pixel at a time.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle5_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_4.MouseMoveEvent
        ' Raised before the button is checked, so a plain hover without a press still changes the
        ' stacking order.
        triangle5_4.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle5_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The pointer's Y is read into MouseNewPos but not used for the position. Only
                    ' its X feeds formNewPos in this branch.
                    formNewPos.Y = triangle5_4.Top + 1
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle5_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: Left 1, pointer at (300, 75) gives (2, 75). The next event sees
                    ' Left 2 and, if Top is above 1, lets the piece follow the pointer.
                    formNewPos.X = triangle5_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Both coordinates are copied from the pointer with no offset or clamping, so
                    ' nothing here keeps the piece inside Panel1.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' A Refresh on every free move keeps the form redrawn while the piece follows
                    ' the pointer; it runs after the shared fields are updated.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle5_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_5.MouseMoveEvent
        ' Each handler raises only its own piece, so the other pieces keep their relative order.
        triangle5_5.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle5_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event in this branch adds exactly one pixel, so how long a piece stays
                    ' pinned depends on how far above 1 its Top must climb, not on pointer speed.
                    formNewPos.Y = triangle5_5.Top + 1
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle5_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left is tested only when Top is above 1. A piece with Top 0 and Left -4 is
                    ' therefore handled by the top branch until its Top reaches 2.
                    formNewPos.X = triangle5_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    ' Example: pointer at screen (250, 180) with Panel1's origin at screen (10,
                    ' 20) places the corner at (240, 160).
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_5.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos receives the converted pointer position in every branch,
                    ' including the edge ones where that position did not decide the piece's
                    ' location.
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle5_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle5_6.MouseMoveEvent
        ' Runs even when the event carries no press, so every pass of the pointer over the piece
        ' raises it.
        triangle5_6.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle5_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (120, -2) and pointer at (140, 30) give (140, -1). Three
                    ' more events reach Top 2, after which the pointer's Y takes over.
                    formNewPos.Y = triangle5_6.Top + 1
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle5_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Here X grows from the piece's own Left, so a pointer moving right does not
                    ' speed the piece's move off the left edge.
                    formNewPos.X = triangle5_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The piece moves by the pointer's full displacement each event, so a fast
                    ' drag can carry it past Panel1's bounds in a single step.
                    formNewPos.Y = MouseNewPos.Y
                    triangle5_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle6_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_1.MouseMoveEvent
        ' BringToFront is repeated on every event while dragging, not only when the drag starts.
        triangle6_1.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle6_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Adding 1 to Top moves the piece one pixel down, because client Y grows
                    ' downward in Windows Forms coordinates.
                    formNewPos.Y = triangle6_1.Top + 1
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle6_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: piece at (-1, 40) and pointer Y 55 give (0, 55), then (1, …) and
                    ' (2, …). Three events in all are needed before Left exceeds 1.
                    formNewPos.X = triangle6_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    ' Example: pointer at Panel1 (64, 32) puts the piece's corner at (64, 32),
                    ' whatever point inside the piece was first pressed.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle6_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_2.MouseMoveEvent
        ' Same per-event raising as the other pieces, so moving over several pieces in turn
        ' changes their order each time.
        triangle6_2.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle6_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' X tracks the pointer while Y is pinned to the edge, so during this branch
                    ' the piece slides sideways along the top edge.
                    formNewPos.Y = triangle6_2.Top + 1
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle6_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Like the top branch, this adds 1 to the piece's current Left, so the result
                    ' depends on where the piece already is and not on the pointer.
                    formNewPos.X = triangle6_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Location is set from formNewPos, which every piece handler also writes, so
                    ' formNewPos must be fully refilled before this assignment, as both lines
                    ' above do.
                    triangle6_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle6_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_3.MouseMoveEvent
        ' Even with no drag in progress, this handler reorders the pieces as the pointer passes
        ' over them.
        triangle6_3.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle6_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: Top -10 climbs to -9 on the first event here, and eleven more
                    ' events bring it to 2.
                    formNewPos.Y = triangle6_3.Top + 1
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle6_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' The pointer's Y drives the piece's vertical position, so the piece slides up
                    ' and down along the left edge while creeping right.
                    formNewPos.X = triangle6_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_3.Location = formNewPos
                    ' formPos ends up equal to the new Location in all three branches, so it
                    ' always holds the last placed corner of whichever piece moved.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle6_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_4.MouseMoveEvent
        ' Raised first, so a piece under the pointer comes to the front even when it is neither
        ' pressed nor dragged.
        triangle6_4.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle6_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: pointer at Panel1 (200, 5) with the piece at Top 0 gives (200, 1).
                    ' A second event gives (200, 2), and then the free branch moves it to the
                    ' pointer's Y.
                    formNewPos.Y = triangle6_4.Top + 1
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle6_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: Left 0 and pointer Y 300 give (1, 300). The next event, with Left
                    ' 1, still matches and gives (2, 300).
                    formNewPos.X = triangle6_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    ' With Top and Left both above 1, the piece follows the pointer exactly,
                    ' including beyond the right or bottom edge of Panel1, since no upper bound is
                    ' tested.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle6_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_5.MouseMoveEvent
        ' Raising happens outside the press test, so the stacking order can change without any
        ' drag.
        triangle6_5.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle6_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The check is inclusive, so Top values of 1, 0 and any negative value all pin
                    ' Y to the edge rule.
                    formNewPos.Y = triangle6_5.Top + 1
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle6_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' X comes from Left + 1 rather than the pointer, so the pointer may sit far to
                    ' the right while the piece still creeps one pixel at a time.
                    formNewPos.X = triangle6_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints only after a free move. A piece pinned against an edge is moved
                    ' without this full-form redraw.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle6_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle6_6.MouseMoveEvent
        ' Same hover and drag raising as the other handlers, applied to this piece only.
        triangle6_6.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle6_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (15, 1) and pointer at (90, -20) give (90, 2). The next
                    ' event then moves it to (90, -20), back into this branch.
                    formNewPos.Y = triangle6_6.Top + 1
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle6_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left 1 also matches, so a piece at X 1 moves to X 2 on one event and is then
                    ' free, unless its Top is 1 or less.
                    formNewPos.X = triangle6_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' No offset between pointer and piece is kept, so the corner lands exactly
                    ' under the pointer at each event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle6_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle7_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_1.MouseMoveEvent
        ' Raised on each event, so while several pieces overlap, the one under the pointer is kept
        ' on top during the drag.
        triangle7_1.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle7_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (0, 0) and pointer at (0, 0) give (0, 1). The top branch
                    ' keeps priority while Top stays at 1 or less, even though Left is also 0.
                    formNewPos.Y = triangle7_1.Top + 1
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle7_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' In the left branch the pointer's Y is used directly, so negative values are
                    ' passed through. A pointer above Panel1 can pull Top to 1 or less, and the
                    ' next event then switches to the top branch.
                    formNewPos.X = triangle7_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    ' Placement uses Panel1 coordinates from PointToClient, so the result is
                    ' independent of where the form sits on the screen.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle7_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_2.MouseMoveEvent
        ' Raised before any other test, as in every handler here.
        triangle7_2.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle7_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (40, -1) and pointer at (45, 100) give (45, 0), then (45,
                    ' 1), then (45, 2). Only the fourth event lets the pointer's Y place it at
                    ' 100.
                    formNewPos.Y = triangle7_2.Top + 1
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle7_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' The left branch is only tried when Top is above 1. A piece at Top 2 and Left
                    ' 1 becomes (2, pointer Y) here.
                    formNewPos.X = triangle7_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form repaints at the end of the free branch, after the piece's Location
                    ' and the shared fields are already updated.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle7_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_3.MouseMoveEvent
        ' Raised on every move event, before the press test, like the other pieces.
        triangle7_3.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle7_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (5, 1) with the pointer at (-30, 50) gives (-30, 2). The
                    ' next event then enters the left branch, since Left is -30.
                    formNewPos.Y = triangle7_3.Top + 1
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle7_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: piece at (-2, 10) and pointer at (0, 10) give (-1, 10). The
                    ' pointer's X of 0 has no effect on the result.
                    formNewPos.X = triangle7_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' When the pointer sits near Panel1's left or top edge, the corner lands at X
                    ' or Y of 1 or less. The next event then applies the edge rule for that side.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle7_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_4.MouseMoveEvent
        ' As elsewhere, raising this piece on each event pushes the others back in the z-order.
        triangle7_4.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle7_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Adding one per event means a piece pushed far above the top by a fast drag
                    ' needs one event per pixel to come back down to Y 2.
                    formNewPos.Y = triangle7_4.Top + 1
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle7_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: Left -20 needs twenty-two events to reach 2, whatever the pointer
                    ' does horizontally.
                    formNewPos.X = triangle7_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh redraws the form after every free move, which can be frequent while
                    ' the pointer moves quickly.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle7_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_5.MouseMoveEvent
        ' Raised first so the piece stays on top during its own drag.
        triangle7_5.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle7_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: pointer at Panel1 X 500 with the piece at Top 1 gives X 500, Y 2.
                    ' The X jump can be large if the pointer travelled far since the last event.
                    formNewPos.Y = triangle7_5.Top + 1
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle7_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Top is above 1 on this path, and Y follows the pointer, so moving the
                    ' pointer up can bring Top back to 1 or less and hand the piece to the top
                    ' branch on the next event.
                    formNewPos.X = triangle7_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: pointer at (3, 3) places the corner at (3, 3). A pointer at (1, 3)
                    ' would put Left at 1, and the next event then uses the left branch.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    Private Sub triangle7_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle7_6.MouseMoveEvent
        ' Like the other handlers, this raises the piece on every move event, pressed or not.
        triangle7_6.BringToFront()
        If e.button = 1 Then 'si clic gauche
            If _mouseDown Then
                ' si triangle est contre bord supérieur de la forme
                If triangle7_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: piece at (220, 1) and pointer at (230, 400) give (230, 2). The free
                    ' branch then moves it to (230, 400) on the next event.
                    formNewPos.Y = triangle7_6.Top + 1
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est contre bord gauche de la forme
                ElseIf triangle7_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Example: piece at (1, 80) and pointer at (600, 90) give (2, 90). Despite the
                    ' pointer being far to the right, the piece moves only one pixel horizontally.
                    formNewPos.X = triangle7_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' si triangle est libre
                Else
                    ' Last of the nineteen identical handlers. Any change to the drag rule has to
                    ' be made in every one of them to keep the pieces consistent.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle7_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint comes last, after Location, formPos and MouseCurrentPos have all
                    ' been updated for this piece.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
