' Lets the user drag nineteen picture pieces across Panel1 with the left mouse button, with one
' MouseMoveEvent handler per piece wired through Handles. Each handler first raises its piece. It
' moves the piece only when the event's button value is 1 and the shared _mouseDown flag is
' already True, so whatever sets that flag has to run before a drag can start. The pointer comes
' from Control.MousePosition converted into Panel1's coordinates, and the piece's top-left corner
' is put there, except near Panel1's top or left edge, where one axis creeps by one pixel per
' event instead. All handlers write the same form fields MouseNewPos, formNewPos, formPos and
' MouseCurrentPos, so after any move those fields hold the last moved piece's values.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves triangle14_3 so its top-left corner follows the pointer while it is dragged. Every
    ''' other handler here repeats these steps for its own piece, so a change to the drag rules has
    ''' to be made in each of them. Only e.button is read from the event, and sender is not used.
    ''' </summary>
    Private Sub triangle14_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_3.MouseMoveEvent
        ' This runs before the button and flag tests, so even moving the pointer over the piece
        ' with no button held lifts it above its sibling controls.
        triangle14_3.BringToFront()
        ' The value must equal exactly 1. Any other value, including 0 when no button is reported,
        ' leaves the piece where it is.
        If e.button = 1 Then
            ' These handlers only read _mouseDown and never set it, so with the button held the
            ' piece still stays put until other code has made the flag True.
            If _mouseDown Then
                ' The piece counts as at the top edge when its Top is no more than one pixel below
                ' Panel1's top. A Top of 1 takes this branch and 2 does not. The
                ' top test comes first, so a piece near both edges gets only the vertical nudge.
                If triangle14_3.Top <= 1 Then
                    ' Control.MousePosition is the pointer position in screen coordinates. Converted
                    ' to Panel1's, it becomes the piece's top-left corner directly, with no offset for where
                    ' inside the piece the pointer sits.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y does not follow the pointer here. It is the piece's own Top plus
                    ' one: the piece at (250, 0) and a pointer at (260, 5) give the new Location
                    ' (260, 1). Two events in a row in this band move Y from 0 to 2 whatever
                    ' the pointer's Y is.
                    formNewPos.Y = triangle14_3.Top + 1
                    ' Both X and Y of the shared formNewPos were written just above, so nothing
                    ' left in it by another piece's handler reaches this Location.
                    triangle14_3.Location = formNewPos
                    ' formPos and MouseCurrentPos are written on each move but read by none of
                    ' these handlers. After this branch they hold the piece's corner and the
                    ' pointer point, which differ in Y.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X is the piece's own Left plus one and Y follows the pointer:
                    ' the piece at (1, 40) and a pointer at (0, 45) give (2, 45).
                    formNewPos.X = triangle14_3.Left + 1
                    ' Y follows the pointer, so a pointer above Panel1 gives a negative Y here.
                    ' The next event then takes the top branch, since Top is tested before Left.
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Away from both edges the corner jumps to the pointer. A piece at (100, 100)
                    ' grabbed near its middle with the pointer at (130, 120) lands at (130, 120),
                    ' so the spot that was under the pointer is not kept under it.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch calls Refresh, which invalidates the form and its children
                    ' and redraws them at once. The two edge branches rely on the Location change
                    ' alone to repaint.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle14_4, with the same button test, flag test and three branches as
    ''' the triangle14_3 handler.
    ''' </summary>
    Private Sub triangle14_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_4.MouseMoveEvent
        triangle14_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Negative Tops take this branch too. A piece at Top -3 reaches -2, -1, 0, 1 and 2
                ' on five successive events, and only on the sixth does Y follow the pointer.
                If triangle14_4.Top <= 1 Then
                    ' The pointer is still converted in this branch because X keeps following it.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' As in triangle14_3, Y is the piece's own Top plus one rather than the
                    ' pointer's Y.
                    formNewPos.Y = triangle14_4.Top + 1
                    triangle14_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' As in triangle14_3, X is the piece's own Left plus one rather than the
                    ' pointer's X.
                    formNewPos.X = triangle14_4.Left + 1
                    ' Y follows the pointer with no bound, and only the top and left edges are
                    ' tested, so the piece can be pulled past Panel1's bottom.
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The pointer can be left of or above Panel1, giving a negative Left or Top.
                    ' The next event then finds the piece in an edge band and nudges it back one
                    ' pixel per event.
                    triangle14_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs after Location and both stored points are set, so the redraw
                    ' shows the piece at its new place.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle14_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_5.MouseMoveEvent
        triangle14_5.BringToFront()
        If e.button = 1 Then
            ' Every handler tests this same _mouseDown, so nothing in these handlers ties a drag
            ' to the piece on which it began.
            If _mouseDown Then
                If triangle14_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' A piece at (0, 0) with the pointer at (50, 30) goes to (50, 1): X jumps to
                    ' the pointer while Y only creeps.
                    formNewPos.Y = triangle14_5.Top + 1
                    triangle14_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle14_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' In this branch MouseNewPos and formNewPos end up equal, so formPos and
                    ' MouseCurrentPos below match as well.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    Private Sub triangle14_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_6.MouseMoveEvent
        triangle14_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The top test is made first. A piece at (1, 1) with the pointer at (40, 60) goes
                ' to (40, 2), and its Left of 1 is not looked at on this event.
                If triangle14_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_6.Top + 1
                    triangle14_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' The step is one pixel per event however far the pointer moved, so how soon
                    ' the piece leaves the left band depends on how many move events arrive, not
                    ' on the drag distance.
                    formNewPos.X = triangle14_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint is form-wide, so each free move redraws the whole form, not
                    ' just Panel1.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle15_1, repeating the triangle14_3 steps with only the control name
    ''' changed.
    ''' </summary>
    Private Sub triangle15_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_1.MouseMoveEvent
        triangle15_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle15_1.Top <= 1 Then
                    ' Control.MousePosition is read when the handler runs, so the piece goes where
                    ' the pointer is then. That can differ from where the pointer was when the
                    ' event was raised.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_1.Top + 1
                    ' Location is taken in the piece's parent's client coordinates while the point
                    ' is in Panel1's, so the corner lands on the pointer only when Panel1 is that
                    ' parent.
                    triangle15_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle15_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle15_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Because Refresh is the last step of this branch only, a move that ends in
                    ' either edge band is not followed by a forced redraw of the form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle15_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_2.MouseMoveEvent
        triangle15_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top is read from triangle15_2 itself on each event, so which branch runs depends
                ' on where the piece already is, not on where the pointer is.
                If triangle15_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_2.Top + 1
                    triangle15_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle15_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' A piece at Left -4 reaches Left 2 after six events in this branch whatever
                    ' the pointer does, as long as its Top stays above 1.
                    formNewPos.X = triangle15_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh paints synchronously inside the handler, so later move events are
                    ' handled only after this paint finishes.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub triangle15_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_3.MouseMoveEvent
        ' Raising comes before the tests, so a piece that is only hovered also ends up above the
        ' others.
        triangle15_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle15_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_3.Top + 1
                    triangle15_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle15_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle15_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer may lie left of Panel1. At (-10, 50) the piece goes to (-10,
                    ' 50), and on the next event its Left of -10 sends it to the left branch,
                    ' which sets X to -9.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle15_4. Like the rest, it changes only its own piece's Location and
    ''' the shared fields.
    ''' </summary>
    Private Sub triangle15_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_4.MouseMoveEvent
        triangle15_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle15_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the pointer in this band, so pulling the pointer far down from the
                    ' top edge still moves the piece down only one pixel on this event.
                    formNewPos.Y = triangle15_4.Top + 1
                    triangle15_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle15_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle15_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The conversion is repeated in each branch rather than made once before the
                    ' If. Every branch needs it, since each sets MouseCurrentPos from it.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle15_5, with the same rules as triangle14_3_MouseMoveEvent.
    ''' </summary>
    Private Sub triangle15_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_5.MouseMoveEvent
        triangle15_5.BringToFront()
        If e.button = 1 Then
            ' The button and flag tests are nested, so both must pass. A True flag with e.button 0
            ' does nothing beyond the BringToFront above.
            If _mouseDown Then
                If triangle15_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_5.Top + 1
                    triangle15_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle15_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle15_5.Left + 1
                    ' With Top above 1 and Left at or below 1, a piece at (0, 80) with the pointer
                    ' at (30, 90) goes to (1, 90).
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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
    ''' Drag handler for triangle15_6.
    ''' </summary>
    Private Sub triangle15_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle15_6.MouseMoveEvent
        triangle15_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A Top of exactly 1 still counts as the edge, so this branch sets Y to 2. The
                ' following event, finding Top 2, lets Y follow the pointer.
                If triangle15_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle15_6.Top + 1
                    triangle15_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle15_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle15_6.Left + 1
                    ' Y is copied from the pointer unchanged, so a piece held against the left
                    ' edge follows vertical pointer motion fully while moving right by one pixel
                    ' per event.
                    formNewPos.Y = MouseNewPos.Y
                    triangle15_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This branch is reached only when Top and Left are both at least 2.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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
    ''' Drag handler for triangle16_1.
    ''' </summary>
    Private Sub triangle16_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_1.MouseMoveEvent
        triangle16_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle16_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The new Y depends only on the current Top. A Top of -10 gives -9 whether the
                    ' pointer is above, on or below the panel.
                    formNewPos.Y = triangle16_1.Top + 1
                    triangle16_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle16_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle16_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Pointer X and Y become Left and Top as they are, with no clamping to
                    ' Panel1's size, so the piece can be placed past the right or bottom edge.
                    triangle16_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle16_2.
    ''' </summary>
    Private Sub triangle16_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_2.MouseMoveEvent
        triangle16_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle16_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_2.Top + 1
                    triangle16_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle16_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle16_2.Left + 1
                    ' From Left 1 this sets X to 2. On the next event, if Top is above 1, the free
                    ' branch runs and X jumps to the pointer.
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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
    ''' Drag handler for triangle16_3.
    ''' </summary>
    Private Sub triangle16_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_3.MouseMoveEvent
        triangle16_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle16_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Since Y comes from the piece and not the pointer, formPos and
                    ' MouseCurrentPos disagree here. A pointer at (70, 15) on a piece at Top 0
                    ' leaves MouseCurrentPos at (70, 15) and formPos at (70, 1).
                    formNewPos.Y = triangle16_3.Top + 1
                    triangle16_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle16_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle16_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle16_4.
    ''' </summary>
    Private Sub triangle16_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_4.MouseMoveEvent
        triangle16_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Both edge tests use "<= 1", so a piece at Top 0 or 1 is nudged even though it
                ' lies inside Panel1.
                If triangle16_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_4.Top + 1
                    triangle16_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle16_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left 0 becomes 1 on this event and 2 on the next. After that the free branch
                    ' takes over, provided Top is above 1.
                    formNewPos.X = triangle16_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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
    ''' Drag handler for triangle16_5.
    ''' </summary>
    Private Sub triangle16_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_5.MouseMoveEvent
        triangle16_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' A piece in the top band leaves it only through the nudge, one pixel per event,
                ' whatever the pointer's vertical movement.
                If triangle16_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle16_5.Top + 1
                    triangle16_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle16_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle16_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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
    ''' Drag handler for triangle16_6.
    ''' </summary>
    Private Sub triangle16_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle16_6.MouseMoveEvent
        triangle16_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                If triangle16_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The vertical nudge ignores e.button's history and the pointer's speed. Each
                    ' event that reaches here adds exactly one to Top.
                    formNewPos.Y = triangle16_6.Top + 1
                    triangle16_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle16_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle16_6.Left + 1
                    ' Only the Left is nudged here. A piece at (1, 300) with the pointer at (5,
                    ' 310) moves to (2, 310).
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle16_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This is the only repaint in the handler, and it happens once per event while
                    ' the piece moves freely.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle17_1.
    ''' </summary>
    Private Sub triangle17_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_1.MouseMoveEvent
        triangle17_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The Top test runs before the Left test, so a piece at both edges keeps creeping
                ' down while its X follows the pointer.
                If triangle17_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_1.Top + 1
                    triangle17_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle17_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Here the pointer fixes both coordinates, so leaving an edge band can make
                    ' the piece jump straight to wherever the pointer now is.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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
    ''' Drag handler for triangle17_2.
    ''' </summary>
    Private Sub triangle17_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_2.MouseMoveEvent
        triangle17_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Values of 1 or less, negative ones included, select the top nudge, so a piece
                ' dragged above Panel1 returns one pixel per event.
                If triangle17_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_2.Top + 1
                    triangle17_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle17_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y follows the pointer only in this branch and the left branch. The top
                    ' branch never uses the pointer's Y.
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh redraws the form and its children immediately rather than waiting
                    ' for the next paint cycle.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle14_3_MouseMoveEvent, applied to triangle17_3. It writes the same
    ''' shared formNewPos; its edge nudges start from its own Top or Left.
    ''' </summary>
    Private Sub triangle17_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_3.MouseMoveEvent
        triangle17_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The top band is tested first, as in triangle14_3, so a piece at (0, 0) has only
                ' its Y nudged.
                If triangle17_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_3.Top + 1
                    triangle17_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Left -2 becomes -1 here, and Left 2 is reached after four such events if Top
                    ' stays above 1.
                    formNewPos.X = triangle17_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' The Location is set from the converted pointer directly, so it equals
                    ' MouseNewPos exactly.
                    triangle17_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this free branch forces a full redraw. The edge branches do not call
                    ' it.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
