' Lets the user drag triangle pieces around Panel1 with one MouseMoveEvent handler per piece. All
' nineteen handlers share the same body. Each handler raises its piece and reads the pointer in
' Panel1 client coordinates. It then places the piece's top-left corner at the pointer, except
' near the top or left edge, where one axis is instead stepped one pixel from the piece's current
' place. All handlers write the same form-level fields formNewPos, formPos and MouseCurrentPos.
' They only move a piece when _mouseDown is already True, and no handler sets that flag.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Repositions triangle20_5 only when the event's button value equals 1 and _mouseDown is True.
    ''' The pointer is read from Control.MousePosition when the handler runs, not from the event
    ''' arguments, so the piece goes wherever the pointer is at that moment.
    ''' </summary>
    Private Sub triangle20_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_5.MouseMoveEvent
        ' Raising the piece comes before either guard. It happens on every event this handler
        ' receives, including ones that then fail the button or _mouseDown test and move nothing.
        triangle20_5.BringToFront()
        ' This is an exact equality test. Any other button value skips the whole body and leaves
        ' every shared field as it was.
        If e.button = 1 Then
            If _mouseDown Then

                ' The top-edge test runs first. When the piece meets both the top and left
                ' conditions, only Y is nudged and X keeps following the pointer. The test
                ' includes a one-pixel margin: any piece Top of 1 or less
                ' takes this branch.
                If triangle20_5.Top <= 1 Then
                    ' MousePosition is in screen coordinates, and PointToClient maps it into
                    ' Panel1's client space. With the panel's client origin at screen (200, 150),
                    ' a pointer at (260, 151) gives (60, 1).
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows from the piece's own Top, not from the pointer. Each move event
                    ' at the edge pushes the piece down one more pixel: 0, then 1, then 2.
                    formNewPos.Y = triangle20_5.Top + 1
                    ' Both X and Y of the shared formNewPos were written just above. Nothing left
                    ' over from another piece's handler reaches this placement.
                    triangle20_5.Location = formNewPos
                    ' formPos and MouseCurrentPos are written in every branch. After any event
                    ' they hold this event's placement and pointer, whichever case ran.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_5.Left <= 1 Then
                    ' This branch is reached only when Top is 2 or more, so the top and left
                    ' corrections never both apply in one event.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' X grows from the piece's own Left, not from the pointer, while Y follows
                    ' the pointer. Each move event at the left edge shifts the piece one more
                    ' pixel to the right.
                    formNewPos.X = triangle20_5.Left + 1
                    ' Y still follows the pointer here, so the piece can slide up or down while X
                    ' is being stepped. With Left at -10 and the pointer at panel Y 80, the piece
                    ' goes to (-9, 80).
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' With no edge condition, the piece's top-left corner is put exactly on the
                    ' pointer. Where inside the piece it was grabbed is not kept: grabbing 30
                    ' pixels in shifts the piece so its corner sits under the pointer.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only this branch repaints the whole form. The edge branches change Location
                    ' and rely on whatever redraw that change triggers.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rules for triangle20_6. The three branches differ only in which coordinate
    ''' comes from the pointer and whether the form is repainted.
    ''' </summary>
    Private Sub triangle20_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_6.MouseMoveEvent
        triangle20_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Top wins over left here too, and the nudge adds to the piece's own Top.
                If triangle20_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With the pointer at (120, -8) and Top at -8, the new location is (120, -7).
                    ' The pointer's Y plays no part in this branch.
                    formNewPos.Y = triangle20_6.Top + 1
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' A Left of exactly 1 still counts as the edge. A piece at X 1 steps to X 2 on
                    ' the next event and then leaves this branch.
                    formNewPos.X = triangle20_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint runs on every free-drag event, so a fast drag repaints the form
                    ' many times.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle21_1 with the same three branches. Only the top and left edges are tested, so
    ''' on the right and bottom the piece follows the pointer wherever it goes.
    ''' </summary>
    Private Sub triangle21_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_1.MouseMoveEvent
        triangle21_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' The edge test reads the piece's current Top before the pointer is sampled. The
                ' branch is chosen from where the piece already is, not from where the pointer has
                ' moved.
                If triangle21_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' From Top -1 the piece goes to 0, then 1, then 2, one event at a time. At 2
                    ' the next event falls through to the left test or the free branch.
                    formNewPos.Y = triangle21_1.Top + 1
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle21_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle21_2. In the edge branches formPos takes the stepped position while
    ''' MouseCurrentPos takes the pointer, so after an edge event the two can differ.
    ''' </summary>
    Private Sub triangle21_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_2.MouseMoveEvent
        triangle21_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle21_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Traced with the pointer held at panel Y -20: Top -20 becomes -19, then -18,
                    ' one pixel per event, until Top reaches 2. The free branch then sets Top back
                    ' to -20 if the pointer is still there.
                    formNewPos.Y = triangle21_2.Top + 1
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle21_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle21_3. Each event re-reads the pointer, so the result depends only on the
    ''' current pointer and the piece's current Top and Left. The distance moved since the last
    ''' event plays no part.
    ''' </summary>
    Private Sub triangle21_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_3.MouseMoveEvent
        triangle21_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle21_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_3.Top + 1
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' With Left 0, Top 40 and the pointer at panel (-12, 55), the piece goes to
                    ' (1, 55).
                    formNewPos.X = triangle21_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle21_4. The fields it writes are shared by all the handlers, so a later event on
    ''' another piece replaces formPos and MouseCurrentPos with that piece's values.
    ''' </summary>
    Private Sub triangle21_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_4.MouseMoveEvent
        triangle21_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Top equal to 1 takes this branch and becomes 2. Top equal to 2 does not, and the
                ' pointer then decides Y.
                If triangle21_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_4.Top + 1
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle21_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves triangle21_5 only while both guards hold: a button value of 1 and a True _mouseDown.
    ''' If either fails, the piece is raised but stays where it is.
    ''' </summary>
    Private Sub triangle21_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_5.MouseMoveEvent
        triangle21_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle21_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_5.Top + 1
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle21_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh repaints synchronously, so each free-drag event finishes redrawing
                    ' the form before the handler returns.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle21_6 with the same body. The edge steps always move inward, down for the top
    ''' edge and right for the left edge, never toward the edge.
    ''' </summary>
    Private Sub triangle21_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_6.MouseMoveEvent
        triangle21_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle21_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle21_6.Top + 1
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_6.Left <= 1 Then
                    ' In a corner with Top 0 and Left 0, the top branch wins and gives (pointer X,
                    ' 1). The left step starts only once Top has passed 1.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle21_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle22_1. Only the top-left corner is tested and placed, so the piece's width and
    ''' height play no part in any branch.
    ''' </summary>
    Private Sub triangle22_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_1.MouseMoveEvent
        triangle22_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle22_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_1.Top + 1
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left -3 steps to -2, -1, 0, 1 and 2 over five events while Y tracks the
                    ' pointer. At 2 the piece goes back to the free branch.
                    formNewPos.X = triangle22_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle22_2. The _mouseDown test sits inside the button test, so both must pass
    ''' before the pointer is even read.
    ''' </summary>
    Private Sub triangle22_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_2.MouseMoveEvent
        triangle22_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle22_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step adds to Top, so the result is independent of where the pointer is
                    ' vertically. A pointer far above the panel moves the piece by one pixel just
                    ' as a pointer close to it does.
                    formNewPos.Y = triangle22_2.Top + 1
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle22_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The form repaint follows the field updates, so formPos and MouseCurrentPos
                    ' already hold this event's values when painting runs.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle22_3 the same way as triangle20_5. The nudges add to its own location, not
    ''' to the pointer.
    ''' </summary>
    Private Sub triangle22_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_3.MouseMoveEvent
        triangle22_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' The piece's current Top picks the branch. A piece dragged above the panel by an
                ' earlier free-branch event enters here on the very next event.
                If triangle22_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_3.Top + 1
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle22_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The pointer position becomes the corner position one to one, in Panel1
                    ' client pixels, with no offset or scaling.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle22_4 with the same body. Because the edge branches add to Top or Left, a piece
    ''' far outside the edge needs one event per pixel to come back.
    ''' </summary>
    Private Sub triangle22_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_4.MouseMoveEvent
        triangle22_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle22_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_4.Top + 1
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' With Left at -50, forty-nine events pass in this branch before Left reaches
                    ' -1, and two more bring it to 1 and then 2.
                    formNewPos.X = triangle22_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle22_5. formNewPos is written in full on every accepted event, so each handler's
    ''' result never depends on which piece moved before.
    ''' </summary>
    Private Sub triangle22_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_5.MouseMoveEvent
        triangle22_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle22_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Top 1 plus 1 gives 2, the first value outside this branch. From Top 1, a
                    ' single event is enough to end the top correction.
                    formNewPos.Y = triangle22_5.Top + 1
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle22_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only events handled here trigger a full-form repaint. Edge events that keep
                    ' the piece against the border do not.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle22_6 with the same three branches, chosen in the order top, left, then free.
    ''' </summary>
    Private Sub triangle22_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_6.MouseMoveEvent
        triangle22_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle22_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle22_6.Top + 1
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' X is rebuilt from the piece's own Left, so horizontal pointer motion is
                    ' ignored until Left passes 1.
                    formNewPos.X = triangle22_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle23_1. The guards are tested before anything else is read, so a failed button
    ''' test costs only the raise above.
    ''' </summary>
    Private Sub triangle23_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_1.MouseMoveEvent
        triangle23_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle23_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With Top at 0 and the pointer at (75, 300), the piece goes to (75, 1). The
                    ' pointer's 300 is used again only once Top passes 1.
                    formNewPos.Y = triangle23_1.Top + 1
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle23_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint covers the whole form, not just Panel1 or the piece.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle23_2. Like the others, it writes the shared fields only inside the
    ''' accepted-drag path, so rejected events leave earlier values standing.
    ''' </summary>
    Private Sub triangle23_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_2.MouseMoveEvent
        triangle23_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle23_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_2.Top + 1
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' Left 1 becomes 2 and Y takes the pointer's value, so one event at the left
                    ' edge can move the piece both right and vertically.
                    formNewPos.X = triangle23_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle23_3 with the same body. The top and left edge tests both use a fixed
    ''' threshold of 1, independent of the piece's size.
    ''' </summary>
    Private Sub triangle23_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_3.MouseMoveEvent
        triangle23_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle23_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Each event nudges Y up by exactly one, whatever the time between events or
                    ' the distance the pointer moved.
                    formNewPos.Y = triangle23_3.Top + 1
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle23_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repainting only after the Location change means the redraw shows the piece
                    ' at its new place.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle23_4 the same way as triangle20_5. The nudges build on its own
    ''' location.
    ''' </summary>
    Private Sub triangle23_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_4.MouseMoveEvent
        triangle23_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Top is tested first, so a piece that is past both edges is corrected vertically
                ' before horizontally.
                If triangle23_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_4.Top + 1
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = triangle23_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' As in every free branch, the corner jumps straight to the pointer's client
                    ' position.
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle23_5, the last piece handled here, with the identical top, left and free
    ''' branches and the same shared fields.
    ''' </summary>
    Private Sub triangle23_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_5.MouseMoveEvent
        triangle23_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle23_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle23_5.Top + 1
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    ' With Left at -4 and the pointer at panel (30, 90), the piece goes to (-3,
                    ' 90). The pointer's X of 30 is ignored until Left passes 1.
                    formNewPos.X = triangle23_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(System.Windows.Forms.Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint happens only when the pointer alone decided both coordinates.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
