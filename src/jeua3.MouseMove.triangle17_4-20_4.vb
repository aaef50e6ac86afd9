' Lets the user drag nineteen triangle pieces around Panel1 with the left mouse button, through
' one MouseMoveEvent handler per piece with the same body. On each move event the piece is raised.
' Then, if the button value is 1 and the _mouseDown flag is set, the handler reads the screen
' pointer, converts it to Panel1 coordinates and sets the piece's Location from it. Only the top
' and left edges are guarded: a piece at Top or Left 1 or less is pushed 1 pixel inward per event
' instead of following the pointer on that axis. All handlers write the same shared fields
' formNewPos, MouseNewPos, formPos and MouseCurrentPos, so after any event those fields describe
' the piece that moved last.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drags triangle17_4 while the left button is held. It raises the piece, then puts it at the
    ''' pointer, or nudges it 1 pixel inward when its Top or Left is within 1 of Panel1's edge. The
    ''' eighteen handlers below repeat this logic line for line with only the piece name changed, so
    ''' a change made here has to be copied into each of them.
    ''' </summary>
    Private Sub triangle17_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_4.MouseMoveEvent
        ' This runs on every move event over the piece, before the button test, so just hovering
        ' with no button held lifts this piece above its siblings in the z-order.
        triangle17_4.BringToFront()
        ' Any button value other than exactly 1 skips the move, and the raise above is then the
        ' only effect of the event.
        If e.button = 1 Then
            ' The flag and the button value must both hold for the piece to move; this handler
            ' never changes _mouseDown, only reads it.
            If _mouseDown Then
                ' The top test runs before the left test, so at the top-left corner only Y is
                ' nudged and X keeps following the pointer. The limits are Panel1's top and left
                ' edges, in the space of the piece's Top and Left.
                If triangle17_4.Top <= 1 Then
                    ' The pointer is read from Control.MousePosition on each event, not from the
                    ' fields of e, and converted from screen to Panel1 coordinates.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' X still tracks the pointer here, so a piece pinned against the top can slide
                    ' sideways freely while its Y is held at the edge.
                    formNewPos.X = MouseNewPos.X
                    ' The Y nudge starts from this piece's own Top. While the piece stays at or above
                    ' the line, it creeps down 1 pixel per move event whatever the pointer's Y,
                    ' for example 0 becomes 1.
                    formNewPos.Y = triangle17_4.Top + 1
                    ' Location takes formNewPos as a whole Point, and both of its coordinates were
                    ' just written, so nothing left in the shared field by another piece's handler
                    ' leaks into this placement.
                    triangle17_4.Location = formNewPos
                    ' formPos and MouseCurrentPos get the placement and the converted pointer in
                    ' every branch, so their values always belong to whichever piece moved last.
                    formPos = formNewPos
                    ' This branch has no Me.Refresh, unlike the free branch; the redraw here
                    ' relies on setting Location alone.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' X creeps right by 1 per move event from the piece's own Left, for example
                    ' 1 becomes 2, while Y follows the pointer.
                    formNewPos.X = triangle17_4.Left + 1
                    ' This branch is reached only when Top is above 1, so the top edge is already
                    ' clear. Y follows the pointer directly: a pointer at panel Y 120 puts the Top
                    ' at 120.
                    formNewPos.Y = MouseNewPos.Y
                    ' With Left 0 and the pointer at panel X -30, Left becomes 1 and then 2 over
                    ' two events. After that the free branch puts it back at -30 if the pointer
                    ' has not moved right.
                    triangle17_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The free branch is taken once both Top and Left are above 1. For example,
                    ' with Panel1's client origin at screen (100, 80) and the pointer at screen
                    ' (500, 300), MouseNewPos is (400, 220).
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' The piece's top-left corner goes to the pointer itself, with no offset kept
                    ' from where the piece was grabbed. A piece grabbed 10 pixels in from its
                    ' corner therefore jumps by that much on the first move.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Only the top and left edges are tested. A pointer past Panel1's right or
                    ' bottom edge places the piece there with no nudge. A pointer above or left of
                    ' the panel gives a negative Location, which the edge branches then walk back
                    ' 1 pixel per event.
                    triangle17_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaints the whole form and its children at once on every free move,
                    ' which the two edge branches never do.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle17_5. It shares formNewPos with every
    ''' other piece; an edge nudge continues from its own Top or Left.
    ''' </summary>
    Private Sub triangle17_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_5.MouseMoveEvent
        triangle17_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top 1 counts as at the edge just as 0 or a negative Top does; only Top 2 or more
                ' lets the left test or the free branch run.
                If triangle17_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_5.Top + 1
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle17_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With the pointer at panel (220, 140) and the piece clear of both edges,
                    ' triangle17_5 lands with its corner at (220, 140).
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle17_6. As in each handler, the piece
    ''' raised and moved is the one named in the Handles clause, not sender.
    ''' </summary>
    Private Sub triangle17_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_6.MouseMoveEvent
        triangle17_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle17_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Worked trace: Top -3 becomes -2, -1, 0, 1 and then 2 over five move events,
                    ' after which the free branch takes over.
                    formNewPos.Y = triangle17_6.Top + 1
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle17_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle18_1.
    ''' </summary>
    Private Sub triangle18_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_1.MouseMoveEvent
        triangle18_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The nudge ignores how far away the pointer is. With Top 0 and the pointer at
                    ' panel Y 200, Top goes 0, 1, 2 over two events before the free branch jumps
                    ' it to 200.
                    formNewPos.Y = triangle18_1.Top + 1
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle18_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle18_2.
    ''' </summary>
    Private Sub triangle18_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_2.MouseMoveEvent
        triangle18_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_2.Top + 1
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left 1 gives X 2 here, and one more event then hands the piece to the free
                    ' branch, where X comes from the pointer again.
                    formNewPos.X = triangle18_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle18_3. Its edge nudge starts from its
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle18_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_3.MouseMoveEvent
        triangle18_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' The edge tests look at the piece's current position, not at the pointer.
                    ' With Top 40, Left 12 and the pointer at panel (15, -60), the free branch
                    ' first puts the piece at (15, -60), and only the next event nudges it.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_3.Top + 1
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle18_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle18_4.
    ''' </summary>
    Private Sub triangle18_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_4.MouseMoveEvent
        triangle18_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_4.Top + 1
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle18_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MouseNewPos is also a shared field, but this branch reads it only after
                    ' assigning it here, so no pointer value from another piece's handler is used.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle18_5.
    ''' </summary>
    Private Sub triangle18_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_5.MouseMoveEvent
        triangle18_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' With Top 1 and the pointer at panel (300, -50), the piece goes to (300, 2):
                    ' X jumps to the pointer while Y steps by one.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_5.Top + 1
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle18_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle18_6.
    ''' </summary>
    Private Sub triangle18_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_6.MouseMoveEvent
        triangle18_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle18_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_6.Top + 1
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' With Top 30, Left -4 and the pointer at panel (-40, 90), the piece goes to
                    ' (-3, 90).
                    formNewPos.X = triangle18_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle19_1.
    ''' </summary>
    Private Sub triangle19_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_1.MouseMoveEvent
        triangle19_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_1.Top + 1
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle19_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh paints at once, so each free move event waits for the form's repaint
                    ' to finish before the handler returns.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle19_2. Its edge nudge starts from its
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle19_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_2.MouseMoveEvent
        triangle19_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event adds exactly 1, whatever distance the pointer has moved since the
                    ' last event, so the step size does not depend on pointer speed.
                    formNewPos.Y = triangle19_2.Top + 1
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle19_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle19_3.
    ''' </summary>
    Private Sub triangle19_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_3.MouseMoveEvent
        triangle19_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_3.Top + 1
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_3.Left <= 1 Then
                    ' Top has already been found above 1 here, so no single event ever nudges a
                    ' piece on both axes.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle19_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle19_4.
    ''' </summary>
    Private Sub triangle19_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_4.MouseMoveEvent
        triangle19_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_4.Top + 1
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle19_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Because the corner is placed at the pointer, the piece lies below and to the
                    ' right of it, and pointing near Panel1's far right puts most of the piece
                    ' past that edge.
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle19_5.
    ''' </summary>
    Private Sub triangle19_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_5.MouseMoveEvent
        triangle19_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle19_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_5.Top + 1
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle19_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    ' The left-edge branch ends without Me.Refresh, the same as the top-edge
                    ' branch.
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle19_6.
    ''' </summary>
    Private Sub triangle19_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_6.MouseMoveEvent
        triangle19_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A value equal to 1 counts as at the edge, so a piece dropped at Top 1 is pushed
                ' to 2 on the next move event while the button is held.
                If triangle19_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_6.Top + 1
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle19_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle20_1.
    ''' </summary>
    Private Sub triangle20_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_1.MouseMoveEvent
        ' The raise happens for whichever piece receives the event, so where pieces overlap, the
        ' one that gets the move event ends up on top.
        triangle20_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle20_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_1.Top + 1
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle20_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle20_2.
    ''' </summary>
    Private Sub triangle20_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_2.MouseMoveEvent
        triangle20_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle20_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_2.Top + 1
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle20_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' When Panel1's client origin is at screen (0, 0), screen and panel
                    ' coordinates are equal, so a pointer at (250, 175) puts the piece at (250,
                    ' 175).
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle20_3. Its edge nudge starts from its
    ''' own Top or Left.
    ''' </summary>
    Private Sub triangle20_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_3.MouseMoveEvent
        triangle20_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle20_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_3.Top + 1
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left 0 with the pointer at panel Y 5 gives (1, 5). On the next event Top 5
                    ' is above 1, so the left test decides again and gives X 2.
                    formNewPos.X = triangle20_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle17_4, applied to triangle20_4.
    ''' </summary>
    Private Sub triangle20_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_4.MouseMoveEvent
        triangle20_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle20_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_4.Top + 1
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle20_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Once the button test or _mouseDown fails on later events, the piece stays
                    ' where this assignment last put it.
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
