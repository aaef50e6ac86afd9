' Lets the user drag triangle pieces around Panel1 with the left button. Each piece has its own
' MouseMove handler, and all the handlers share one body that differs only in the piece it moves.
' Every event first raises the piece above its siblings. Then, only when e.button is 1 and the
' shared _mouseDown field is True, it moves the piece so its top-left corner follows the pointer,
' converted to Panel1 coordinates. A piece at or above the top edge, or else at or past the left
' edge, is stepped one pixel inward on that axis instead of following the pointer there. Each move
' writes the shared fields formNewPos, formPos and MouseCurrentPos, and only a free move repaints
' the whole form.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles triangle14_4's MouseMoveEvent from the AxTransPicture wrapper; only the button value
    ''' is read from the arguments, and the position is taken from MousePosition instead.
    ''' </summary>
    Private Sub triangle14_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_4.MouseMoveEvent
        ' BringToFront runs before the button tests, so the piece is raised above its siblings on
        ' every move event, even when the pointer only hovers, and a dragged piece is drawn over
        ' any piece it passes.
        triangle14_4.BringToFront()
        ' The test is equality with 1, so any other button value leaves the piece where it is.
        If e.button = 1 Then
            ' _mouseDown is a form field that every handler here reads and none of them sets, so a
            ' drag needs both the button value and this flag at the same event.
            If (_mouseDown) Then

                ' Top is measured from the piece's parent, whose top edge is 0. The test also
                ' fires one pixel below that value: it fires for a Top of 1 or less.
                If triangle14_4.Top <= 1 Then

                    ' MousePosition gives the pointer in screen coordinates, converted to Panel1's.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X tracks the pointer along the top edge, so the piece can still slide
                    ' sideways while Y is stepped.
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the pointer here. It steps one pixel past the piece's
                    ' own Top, so each event at the edge pushes the piece down by one: a Top
                    ' of 0 gives 1 while X tracks the pointer.
                    formNewPos.Y = triangle14_4.Top + 1

                    ' Location is relative to the piece's parent; when that parent is Panel1, the
                    ' piece's top-left corner lands on the pointer, not the point where the piece
                    ' was grabbed.
                    triangle14_4.Location = formNewPos
                    ' formPos gets the same point on every branch that moves a piece, so after any
                    ' drag event it equals the Location just given.
                    formPos = formNewPos

                    ' MouseCurrentPos keeps the raw converted pointer, which here differs from the
                    ' piece on Y: with Top 0 and the pointer at (30, -12), the piece goes to (30,
                    ' 1) while MouseCurrentPos holds (30, -12).
                    MouseCurrentPos = MouseNewPos

                ElseIf triangle14_4.Left <= 1 Then

                    ' This is the top rule with the axes swapped, and it is reached only when the
                    ' top test failed. X steps one pixel past the piece's own Left and Y follows the
                    ' pointer: a Left of 1 gives 2.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Starting from Left -3, successive events give -2, -1, 0, 1 and 2; at Left 2
                    ' this test fails and the free branch takes X from the pointer again.
                    formNewPos.X = triangle14_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle14_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' The free branch handles every piece whose Top and Left are both 2 or more.
                    ' Both axes follow the pointer with no clamp, so the piece can be put past an
                    ' edge, and the next event then hands it to an edge branch.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    ' With the pointer at (120, 75) in Panel1 coordinates, Location becomes (120,
                    ' 75), and formPos and MouseCurrentPos both hold that point.
                    triangle14_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Refresh invalidates the form and repaints it and its child controls at once;
                    ' the two edge branches end without this call.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same body as the triangle14_4 handler, for triangle14_5; each test reads this piece's own
    ''' Top and Left, so one piece's edge stepping does not depend on any other piece.
    ''' </summary>
    Private Sub triangle14_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_5.MouseMoveEvent
        triangle14_5.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle14_5.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A piece far above the edge recovers slowly: from Top -40 it takes 42 events
                    ' to reach Top 2, the first value that fails this test.
                    formNewPos.Y = triangle14_5.Top + 1

                    triangle14_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle14_5.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle14_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle14_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches the triangle14_4 handler for triangle14_6; the Handles clause requires triangle14_6
    ''' to be a WithEvents field of the form, so renaming the control means updating this clause.
    ''' </summary>
    Private Sub triangle14_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_6.MouseMoveEvent
        triangle14_6.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle14_6.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_6.Top + 1

                    triangle14_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle14_6.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With Top 20, Left 0 and the pointer at (-8, 55), the top test fails, this
                    ' branch runs, and the piece moves to (1, 55).
                    formNewPos.X = triangle14_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle14_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle14_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as the triangle14_4 handler, applied to triangle15_1. The edge steps start
    ''' from its own Top or Left.
    ''' </summary>
    Private Sub triangle15_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_1.MouseMoveEvent
        triangle15_1.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle15_1.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 1 counts as at the edge: the piece moves to Top 2 on this event, and the
                    ' next event takes the free branch if Left is also 2 or more.
                    formNewPos.Y = triangle15_1.Top + 1

                    triangle15_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle15_1.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' Every branch assigns both X and Y of formNewPos, so no coordinate left by an
                    ' earlier event or by another piece's handler carries into this move.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as the triangle14_4 handler, moving triangle15_2.
    ''' </summary>
    Private Sub triangle15_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_2.MouseMoveEvent
        triangle15_2.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle15_2.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' While the pointer stays above the top edge, the piece climbs one pixel per
                    ' event to Top 2; then the free branch sets Top back to the pointer's Y, and
                    ' the climb starts again.
                    formNewPos.Y = triangle15_2.Top + 1

                    triangle15_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle15_2.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the triangle14_4 handler, moving triangle15_3.
    ''' </summary>
    Private Sub triangle15_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_3.MouseMoveEvent
        triangle15_3.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle15_3.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_3.Top + 1

                    triangle15_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle15_3.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Left is stepped from the piece's current value, not from the pointer, so how
                    ' far the pointer is past the left edge has no effect on X in this branch.
                    formNewPos.X = triangle15_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Refresh repaints the whole form, not just Panel1 or this piece, on each free
                    ' move.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle15_4 follows the same three-branch rule as triangle14_4.
    ''' </summary>
    Private Sub triangle15_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_4.MouseMoveEvent
        triangle15_4.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                ' The top test comes before the left test, so a piece at Top -5 and Left -5 is
                ' stepped only on Y, to -4, while X jumps to the pointer.
                If triangle15_4.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_4.Top + 1

                    triangle15_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle15_4.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_4.Location = formNewPos
                    ' formPos and formNewPos hold the same point after every move, and all the
                    ' handlers share them, so they describe whichever piece moved last.
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same handler body as triangle14_4, bound to triangle15_5.
    ''' </summary>
    Private Sub triangle15_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_5.MouseMoveEvent
        triangle15_5.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle15_5.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_5.Top + 1

                    triangle15_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle15_5.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_5.Location = formNewPos
                    formPos = formNewPos

                    ' Here MouseCurrentPos and the piece share Y but differ on X: Left 1 and the
                    ' pointer at (-6, 90) give a Location of (2, 90) and a MouseCurrentPos of (-6,
                    ' 90).
                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle15_6 is dragged by the same rule as triangle14_4.
    ''' </summary>
    Private Sub triangle15_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_6.MouseMoveEvent
        ' Every piece that gets a move event is raised, so passing the pointer over overlapping
        ' pieces changes which one is drawn on top.
        triangle15_6.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle15_6.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_6.Top + 1

                    triangle15_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle15_6.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle15_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' Only the top and left edges have stepping branches, so X and Y here can grow
                    ' past Panel1's width and height with no correction.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle15_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as the triangle14_4 handler, for triangle16_1.
    ''' </summary>
    Private Sub triangle16_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_1.MouseMoveEvent
        triangle16_1.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                ' Negative values count too: a piece dragged to Top -7 is stepped to -6 on the
                ' next event instead of being brought back in one move.
                If triangle16_1.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_1.Top + 1

                    triangle16_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle16_1.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle16_2 uses the triangle14_4 handler's body unchanged.
    ''' </summary>
    Private Sub triangle16_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_2.MouseMoveEvent
        triangle16_2.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle16_2.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_2.Top + 1

                    triangle16_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle16_2.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Starting at Left 0 with Top 50, three events give Left 1, then 2, then the
                    ' pointer's X, because Left 2 fails this test.
                    formNewPos.X = triangle16_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the triangle14_4 handler, applied to triangle16_3.
    ''' </summary>
    Private Sub triangle16_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_3.MouseMoveEvent
        triangle16_3.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle16_3.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_3.Top + 1

                    triangle16_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle16_3.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Edge moves skip this Refresh, so only free moves force the form to repaint
                    ' right away.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle16_4 is dragged exactly as triangle14_4 is.
    ''' </summary>
    Private Sub triangle16_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_4.MouseMoveEvent
        triangle16_4.BringToFront()
        If e.button = 1 Then
            ' _mouseDown is one flag for the whole form, not one per piece, so while it is True a
            ' left-button move over any of these pieces drags that piece.
            If (_mouseDown) Then

                If triangle16_4.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_4.Top + 1

                    triangle16_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle16_4.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same body as the triangle14_4 handler, moving triangle16_5.
    ''' </summary>
    Private Sub triangle16_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_5.MouseMoveEvent
        triangle16_5.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle16_5.Top <= 1 Then

                    ' Each branch reads the pointer again from MousePosition; the coordinates
                    ' carried in the event arguments are not used.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_5.Top + 1

                    triangle16_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle16_5.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_5.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle16_6 follows the triangle14_4 drag rule.
    ''' </summary>
    Private Sub triangle16_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_6.MouseMoveEvent
        triangle16_6.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle16_6.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_6.Top + 1

                    triangle16_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle16_6.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle16_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    ' A pointer at (0, 0) in Panel1 coordinates puts the piece at (0, 0). The next
                    ' event then finds Top 0 and takes the top branch, which gives Top 1 while X
                    ' follows the pointer.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle16_6.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as triangle14_4, for triangle17_1.
    ''' </summary>
    Private Sub triangle17_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_1.MouseMoveEvent
        triangle17_1.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle17_1.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_1.Top + 1

                    triangle17_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle17_1.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only X is stepped here, and Y is copied from the pointer with no test, so a
                    ' piece can pass the top edge in this branch and be handled by the top branch
                    ' on the next event.
                    formNewPos.X = triangle17_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_1.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' triangle17_2 shares the triangle14_4 handler body.
    ''' </summary>
    Private Sub triangle17_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_2.MouseMoveEvent
        triangle17_2.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle17_2.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event adds exactly one pixel, however far the pointer moved, so the
                    ' edge correction goes as fast as move events arrive, not as fast as the
                    ' pointer travels.
                    formNewPos.Y = triangle17_2.Top + 1

                    triangle17_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle17_2.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle17_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the triangle14_4 handler, bound to triangle17_3.
    ''' </summary>
    Private Sub triangle17_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_3.MouseMoveEvent
        triangle17_3.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle17_3.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_3.Top + 1

                    triangle17_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle17_3.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle17_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_3.Location = formNewPos
                    formPos = formNewPos

                    ' In the free branch, formNewPos, formPos and MouseCurrentPos all end up as
                    ' the same point; it is the only branch where the three always agree.
                    MouseCurrentPos = MouseNewPos

                    Me.Refresh()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rule as triangle14_4, moving triangle17_4.
    ''' </summary>
    Private Sub triangle17_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_4.MouseMoveEvent
        triangle17_4.BringToFront()
        If e.button = 1 Then
            If (_mouseDown) Then

                If triangle17_4.Top <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_4.Top + 1

                    triangle17_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                ElseIf triangle17_4.Left <= 1 Then

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle17_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y

                    triangle17_4.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos

                    ' Refresh comes after Location and the shared fields are set, so the repaint
                    ' shows the piece at its new place.
                    Me.Refresh()

                End If

            End If
        End If
    End Sub
End Class
