' Lets the user drag each of nineteen triangle pieces with the left mouse button, through one
' MouseMoveEvent handler per piece, each with the same body. Every handler first raises its piece
' in z-order. Then, while the event reports button value 1 and the shared _mouseDown flag is True,
' it places the piece's top-left corner at the cursor, converted to Panel1 client coordinates. A
' piece whose Top or Left is at most 1 is instead stepped one pixel inward on that axis. All
' handlers write the same fields, formNewPos, formPos, MouseNewPos and MouseCurrentPos, so after a
' move these hold the values of whichever piece moved last.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles cursor moves over triangle58_5. Every handler below repeats this body with its own
    ''' control name, so a change to the drag rules has to be made in each of them.
    ''' </summary>
    Private Sub triangle58_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_5.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        ' BringToFront runs before the button and _mouseDown tests, so a move with no button held
        ' still raises this piece above the pieces it overlaps.
        triangle58_5.BringToFront()
        ' Only a button value of exactly 1 drags the piece. Any other value, including 3, leaves
        ' the piece where it is.
        If (e.button = MOUSEBUTTON_LEFT) Then
            ' _mouseDown is one shared flag, not one per piece, so while it is True the drag
            ' applies to whichever piece reports the move.
            If (_mouseDown) Then
                ' The top test runs before the left test. A piece touching both edges gets only
                ' the vertical step, and its X still follows the cursor. For example,
                ' a piece Top of 1 counts as the edge and 2 does not.
                If triangle58_5.Top <= 1 Then
                    ' MousePosition is in screen coordinates, and PointToClient converts it to
                    ' Panel1 client coordinates. For example, a cursor at screen (500, 300) with
                    ' Panel1's client area starting at screen (100, 50) gives (400, 250).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes from the piece's own Top, not the cursor. For example, if the
                    ' Top was 0, the piece goes to Y 1 while X follows the cursor.
                    ' Repeated events at the edge add one each time.
                    formNewPos.Y = triangle58_5.Top + 1
                    ' Location takes the Panel1 client point as the piece's top-left corner. No
                    ' offset from the spot where the piece was grabbed is subtracted.
                    triangle58_5.Location = formNewPos
                    ' formPos and MouseCurrentPos keep the last placed corner and the last cursor
                    ' point. Each handler overwrites them, so they reflect the most recent move of
                    ' any piece.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_5.Left <= 1 Then
                    ' This branch is reached only when Top is 2 or more, so a piece gets the
                    ' horizontal step only once it is clear of the top edge.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' For example, a Left of 0 places the piece at X 1. Each further event
                    ' that still meets the left test adds another pixel.
                    formNewPos.X = triangle58_5.Left + 1
                    ' Y keeps following the cursor here, so near the left edge the piece slides
                    ' vertically with the mouse while X creeps right one pixel per event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This branch is reached when Top and Left are both at least 2. A piece at (2,
                    ' 2), for example, follows the cursor freely.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints the form and its child controls immediately. Only this
                    ' free-move branch calls it; the two edge branches do not.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same three-way placement as the triangle58_5 handler to triangle58_6, with the
    ''' edge tests reading triangle58_6's own Top and Left.
    ''' </summary>
    Private Sub triangle58_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle58_6.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle58_6.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                ' Negative values also pass this test. A piece at Top -3 needs five events to step
                ' through -2, -1, 0 and 1 to 2, after which it follows the cursor again, provided
                ' Left is above 1.
                If triangle58_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because Y is based on Top and not on the cursor, dragging upward at the edge
                    ' cannot move the piece higher than its current Top plus one.
                    formNewPos.Y = triangle58_6.Top + 1
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle58_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The horizontal step mirrors the vertical one: a Left of 1 becomes 2, and the
                    ' next event leaves the left branch.
                    formNewPos.X = triangle58_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Both coordinates come from the cursor here, so the piece can be dragged back
                    ' to a Top or Left of 1 or below, where the edge branches take over on the
                    ' next event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle58_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle58_5 handler, applied to triangle59_1. The edge steps start
    ''' from its own Top or Left.
    ''' </summary>
    Private Sub triangle59_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_1.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        ' The piece is raised even when the event ends without a drag, since the z-order call sits
        ' outside both tests.
        triangle59_1.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                ' Top is checked first. With Top 1 and Left 0, the piece is placed at Y 2 with X
                ' at the cursor, and the left test is never reached.
                If triangle59_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top is read from the piece before Location changes, so the step starts from
                    ' the position left by the previous event.
                    formNewPos.Y = triangle59_1.Top + 1
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A Left of -2 is stepped to -1, and three more events are needed before the
                    ' piece reaches 2.
                    formNewPos.X = triangle59_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' formNewPos is a shared field, and every branch rewrites both its X and its
                    ' Y, so no value from another piece's drag carries over.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle59_2 with a body identical to the triangle58_5 handler, apart from the
    ''' control it moves.
    ''' </summary>
    Private Sub triangle59_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_2.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle59_2.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            ' With _mouseDown False, the event changes nothing but z-order, even when button 1 is
            ' reported.
            If (_mouseDown) Then
                ' Trace at the corner: a piece at (0, 0) with the cursor at X 0 goes to (0, 1),
                ' then to (0, 2). Only then does Top pass 1, and the left branch moves it to X 1
                ' while Y follows the cursor.
                If triangle59_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_2.Top + 1
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle59_3 with the same drag rules as the triangle58_5 handler.
    ''' </summary>
    Private Sub triangle59_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_3.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle59_3.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                ' The edge limit is 1, not 0, so a piece resting exactly at Top 1 is still nudged
                ' to 2 on the next move.
                If triangle59_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle59_3.Top + 1
                    triangle59_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A cursor at Panel1 client (-10, 40) places the piece at (-10, 40). On the
                    ' next event, Left -10 triggers the left branch and X becomes -9.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle58_5 handler, applied to triangle59_4. The edge steps add one
    ''' to its own Top or Left.
    ''' </summary>
    Private Sub triangle59_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_4.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle59_4.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle59_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' For a Top of 1 this gives 2, so the next event falls through to the left
                    ' test or the free branch.
                    formNewPos.Y = triangle59_4.Top + 1
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle59_5 with the same rules, with the edge tests and steps reading
    ''' triangle59_5's own position.
    ''' </summary>
    Private Sub triangle59_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_5.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle59_5.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle59_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Leaving the edge also crawls. With Top 0 and the cursor at Panel1 Y 300, the
                    ' piece goes to Y 1, then to Y 2, and only the third event puts it at Y 300.
                    formNewPos.Y = triangle59_5.Top + 1
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The same crawl happens on the left. With Left 0 and the cursor at X 250, X
                    ' becomes 1, then 2, and the third event places it at X 250, provided Top
                    ' stays above 1.
                    formNewPos.X = triangle59_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle59_6 with a body that matches the triangle58_5 handler line for line, apart
    ''' from the control name.
    ''' </summary>
    Private Sub triangle59_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle59_6.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle59_6.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle59_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' formNewPos.X was just set from the cursor, so this completes a point that
                    ' mixes the cursor's X with the piece's own stepped Y.
                    formNewPos.Y = triangle59_6.Top + 1
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle59_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle59_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The edge branches run only while the piece sits at or beyond the top or left
                    ' limit. Elsewhere, every drag event lands here.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle59_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle58_5 handler, applied to triangle60_1. The edge steps start
    ''' from its own Top or Left.
    ''' </summary>
    Private Sub triangle60_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_1.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle60_1.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                ' With Top 1 and the cursor at Panel1 (120, 80), the piece lands at (120, 2): X
                ' comes from the cursor, and Y is one more than the old Top.
                If triangle60_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_1.Top + 1
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Left 1 and the cursor at (120, 80), the piece lands at (2, 80),
                    ' provided Top is 2 or more.
                    formNewPos.X = triangle60_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle60_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_2.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle60_2.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle60_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not depend on the cursor here, so vertical mouse motion is ignored
                    ' for as long as Top stays at or below 1.
                    formNewPos.Y = triangle60_2.Top + 1
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_2.Left + 1
                    ' X does not depend on the cursor here, so horizontal mouse motion is ignored
                    ' until Left reaches 2.
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs on every free-move event, so each cursor step during a drag
                    ' repaints the whole form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle60_3 with the three branches in the same order: top edge, then left edge,
    ''' then free move.
    ''' </summary>
    Private Sub triangle60_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_3.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle60_3.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                ' Reordering these tests would change which axis is stepped when a piece sits at
                ' both edges at once.
                If triangle60_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_3.Top + 1
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle58_5 handler, applied to triangle60_4. The edge steps add one
    ''' to its own Top or Left.
    ''' </summary>
    Private Sub triangle60_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_4.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        ' Nothing later in this handler lowers the piece again, so triangle60_4 stays on top of
        ' the pieces it overlaps.
        triangle60_4.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle60_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step is one pixel per event, however far the cursor moved. A cursor 50
                    ' pixels above the panel still moves the piece down by just one pixel.
                    formNewPos.Y = triangle60_4.Top + 1
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle60_4.Left + 1
                    ' Only the top and left limits are tested. No right or bottom limit applies in
                    ' any branch.
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles triangle60_5. Like every handler here, it ignores sender and moves the control named
    ''' in its body.
    ''' </summary>
    Private Sub triangle60_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_5.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle60_5.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle60_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_5.Top + 1
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: Left -1 with cursor Y 60 places the piece at (0, 60). The next
                    ' event, still at Left 0, gives (1, cursor Y), and the one after gives (2,
                    ' cursor Y).
                    formNewPos.X = triangle60_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle60_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle60_6.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle60_6.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle60_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle60_6.Top + 1
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle60_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X is derived from Left and Y from the cursor, the mirror image of the
                    ' top-edge branch above.
                    formNewPos.X = triangle60_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle60_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint comes after Location, formPos and MouseCurrentPos are all
                    ' updated, so the redrawn form shows the final position of this event.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle58_5 handler, applied to triangle61_1. The edge steps start
    ''' from its own Top or Left.
    ''' </summary>
    Private Sub triangle61_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_1.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle61_1.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                ' Mixed example: Top 1 with Left -5 takes this branch, not the left one. Left is
                ' not stepped on this event and can move further out if the cursor X is lower.
                If triangle61_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_1.Top + 1
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left + 1 never looks at the cursor's X, so a cursor far to the right of the
                    ' piece does not speed its return from the left edge.
                    formNewPos.X = triangle61_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle61_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_2.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle61_2.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                ' A piece placed at exactly (1, 1) by the free branch goes to (cursor X, 2) on the
                ' next event. If that cursor X was 1, the following event gives (2, cursor Y).
                If triangle61_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle61_2.Top + 1
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Y comes from the current cursor, so the piece can still be placed at Y 1 or
                    ' below. The next event then switches to the top-edge branch.
                    formNewPos.X = triangle61_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Me.Refresh is the only repaint request in these handlers.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle61_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_3.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle61_3.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle61_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y is one more than the old Top whatever the cursor does, so Y only
                    ' grows while this branch runs.
                    formNewPos.Y = triangle61_3.Top + 1
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle61_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as the triangle58_5 handler, applied to triangle61_4. The edge steps add one
    ''' to its own Top or Left.
    ''' </summary>
    Private Sub triangle61_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_4.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle61_4.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle61_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With Top -1 this gives 0, which is still within the limit, so two further
                    ' events are needed before Y passes 1.
                    formNewPos.Y = triangle61_4.Top + 1
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle61_4.Left + 1
                    ' X is set only from Left here, so a piece at Left 1 or below cannot be
                    ' dragged further left on this event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle61_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle61_5.MouseMoveEvent
        Const MOUSEBUTTON_LEFT As Integer = 1
        triangle61_5.BringToFront()
        If (e.button = MOUSEBUTTON_LEFT) Then
            If (_mouseDown) Then
                If triangle61_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' If the cursor X is also at or below 1, the piece takes that X on this event,
                    ' and the left branch handles it once Top reaches 2.
                    formNewPos.Y = triangle61_5.Top + 1
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle61_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle61_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle61_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
