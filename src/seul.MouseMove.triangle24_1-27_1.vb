' Lets the user drag nineteen triangle pieces around Panel1 with the left mouse button. There is
' one MouseMoveEvent handler for each ActiveX TransPicture control, and every handler has the same
' body. On each move the handler raises its piece. Then, while the left button is held and the
' form-wide _mouseDown flag is True, it puts the piece's top-left corner at the cursor, converted
' to Panel1 coordinates. A piece at or past Panel1's top or left edge is instead pushed one pixel
' inward per event on that axis, while the other axis keeps following the cursor. All handlers
' write the same form fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so those fields
' hold whatever the last dragged piece left in them.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles pointer movement over triangle24_1. The eighteen handlers below repeat this body
    ''' with only the control name changed, so any change to the drag rules has to be made in every
    ''' one of them.
    ''' </summary>
    Private Sub triangle24_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_1.MouseMoveEvent

        ' Raising the piece runs on every move event, before any button test. Just passing the
        ' pointer over a piece lifts it above its neighbours, even when nothing is being dragged.
        triangle24_1.BringToFront()
        ' The ActiveX mouse event reports buttons as a bit mask in which 1 is the left button
        ' alone. A value of 3 (left and right held together) fails this equality test, so pressing
        ' a second button mid-drag stops the piece following.
        If e.button = 1 Then
            ' Both conditions must hold: the button state carried by this event and the form-wide
            ' _mouseDown flag. A left-button move over the piece while the flag is False leaves
            ' the piece where it is.
            If Me._mouseDown = True Then
                ' The piece counts as at the top edge when its Top is no more than one pixel below
                ' Panel1's top. A Top of 1 takes this branch and a Top of 2 does
                ' not.
                If triangle24_1.Top <= 1 Then
                    ' MousePosition is the cursor's screen position, read at the moment of the
                    ' call rather than taken from e, and converted to Panel1's.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X comes straight from the pointer, so the piece's top-left corner jumps to
                    ' the cursor. It does not keep the offset at which the piece was grabbed.
                    formNewPos.X = MouseNewPos.X
                    ' Here Y ignores the pointer and grows by one per event from the piece's
                    ' own Top, for example 0, then 1, then 2. The piece moves down a pixel
                    ' at a time while X still follows the pointer.
                    formNewPos.Y = triangle24_1.Top + 1
                    ' Location is in the parent's coordinates, so this Panel1-based point lands
                    ' under the cursor only when the piece sits directly inside Panel1.
                    triangle24_1.Location = formNewPos
                    ' Within these handlers, formPos and MouseCurrentPos are only written, never
                    ' read back. They record the last corner placed and the last pointer point.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reached only when the piece is clear of the top edge. It uses the same
                    ' one-pixel tolerance, this time against Panel1's left edge.
                    If triangle24_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' This mirrors the top case. X grows by one per event from the piece's
                        ' own Left, for example 0, then 1, while Y follows the pointer.
                        formNewPos.X = triangle24_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Free drag: neither edge test matched, so Top and Left are both at least
                        ' 2. Nothing clamps the result. A cursor above Panel1 gives a negative Y,
                        ' and the next event then takes the top-edge branch.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Only this branch repaints the whole form, and it does so synchronously
                        ' inside the event. The two edge branches leave repainting to whatever the
                        ' Location change itself causes.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1. The sender argument is ignored and the control is named
    ''' directly, so adding another control to this Handles clause would still move triangle24_2.
    ''' </summary>
    Private Sub triangle24_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_2.MouseMoveEvent

        triangle24_2.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' The top test comes first. When Top and Left are both 1 or less, this branch
                ' runs, X follows the pointer, and the left edge is looked at only once Top has
                ' reached 2.
                If triangle24_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_2.Top + 1
                    triangle24_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle24_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle24_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle24_3.
    ''' </summary>
    Private Sub triangle24_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_3.MouseMoveEvent

        triangle24_3.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' A piece left well above the panel climbs back one pixel per event. For example,
                ' Top of -3 becomes -2, -1, 0, 1 and then 2, so five events pass before the
                ' pointer controls Y again.
                If triangle24_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_3.Top + 1
                    triangle24_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle24_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle24_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle24_4.
    ''' </summary>
    Private Sub triangle24_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_4.MouseMoveEvent

        triangle24_4.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle24_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_4.Top + 1
                    triangle24_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle24_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' The left push ends quickly. A Left of 1 becomes 2 in one event, and a
                        ' Left of 0 needs two events, after which X follows the pointer again.
                        formNewPos.X = triangle24_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle24_5.
    ''' </summary>
    Private Sub triangle24_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_5.MouseMoveEvent

        triangle24_5.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle24_5.Top <= 1 Then
                    ' formNewPos is one field shared by every handler, but each branch assigns
                    ' both its X and its Y before it is used. No coordinate left by an earlier
                    ' piece reaches this piece's Location.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_5.Top + 1
                    triangle24_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle24_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle24_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle24_6.
    ''' </summary>
    Private Sub triangle24_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle24_6.MouseMoveEvent

        triangle24_6.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' The edge tests look at where the piece is now, not where the pointer is. A piece
                ' resting at Top 2 with the pointer above the panel first jumps to the negative
                ' pointer Y, and only the following events push it back.
                If triangle24_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle24_6.Top + 1
                    triangle24_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle24_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle24_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle24_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle25_1.
    ''' </summary>
    Private Sub triangle25_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_1.MouseMoveEvent

        triangle25_1.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle25_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' While the piece is at the top edge, the pointer's Y is ignored completely.
                    ' With Top 0 and the pointer at Y 80, two events place the piece at Y 1 and
                    ' then Y 2, and the third event jumps it to 80.
                    formNewPos.Y = triangle25_1.Top + 1
                    triangle25_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle25_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle25_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle25_2.
    ''' </summary>
    Private Sub triangle25_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_2.MouseMoveEvent

        triangle25_2.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle25_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_2.Top + 1
                    triangle25_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle25_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' This is the left-edge counterpart of that lag. With Left 1 and the
                        ' pointer at X 150, one event sets Left to 2, and the next event snaps the
                        ' piece to X 150.
                        formNewPos.X = triangle25_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle25_3.
    ''' </summary>
    Private Sub triangle25_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_3.MouseMoveEvent

        ' The piece is raised before it is moved, so at its new spot it is drawn over any piece it
        ' now overlaps.
        triangle25_3.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle25_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_3.Top + 1
                    triangle25_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle25_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle25_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle25_4.
    ''' </summary>
    Private Sub triangle25_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_4.MouseMoveEvent

        triangle25_4.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle25_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' After any drag, formPos describes whichever piece moved last. Code that
                    ' reads it afterwards cannot tell which of the nineteen pieces that was.
                    formNewPos.Y = triangle25_4.Top + 1
                    triangle25_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle25_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle25_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle25_5.
    ''' </summary>
    Private Sub triangle25_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_5.MouseMoveEvent

        triangle25_5.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle25_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_5.Top + 1
                    triangle25_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle25_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle25_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Free drag can carry the piece past the left edge. With Left 40, Top 50
                        ' and the pointer at X -20, the piece lands at Left -20. The next event
                        ' takes the left branch and sets X to -19.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle25_6.
    ''' </summary>
    Private Sub triangle25_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle25_6.MouseMoveEvent

        triangle25_6.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' Only the top and left edges are tested. A piece dragged past Panel1's right or
                ' bottom side keeps following the pointer with no push back.
                If triangle25_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle25_6.Top + 1
                    triangle25_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle25_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle25_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle25_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle26_1.
    ''' </summary>
    Private Sub triangle26_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_1.MouseMoveEvent

        triangle26_1.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle26_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_1.Top + 1
                    triangle26_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle26_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle26_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh runs on every free-drag event for this piece. Its cost grows
                        ' with everything the form has to redraw, and it happens before the
                        ' handler returns.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle26_2.
    ''' </summary>
    Private Sub triangle26_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_2.MouseMoveEvent

        triangle26_2.BringToFront()
        ' The button test is checked on every event. Once the button is released, moves stop
        ' positioning the piece even if _mouseDown is still True.
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle26_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_2.Top + 1
                    triangle26_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle26_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle26_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle26_3.
    ''' </summary>
    Private Sub triangle26_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_3.MouseMoveEvent

        triangle26_3.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle26_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_3.Top + 1
                    triangle26_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reached only when Top is at least 2. A piece pressed into the top-left
                    ' corner therefore clears the top edge first, and only then is it pushed
                    ' right.
                    If triangle26_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle26_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle26_4.
    ''' </summary>
    Private Sub triangle26_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_4.MouseMoveEvent

        triangle26_4.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' During a drag a piece cannot stay at Top 0 or 1. Each event raises Top by one
                ' until it reaches 2, whatever the pointer does.
                If triangle26_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_4.Top + 1
                    triangle26_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle26_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle26_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle26_5.
    ''' </summary>
    Private Sub triangle26_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_5.MouseMoveEvent

        triangle26_5.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle26_5.Top <= 1 Then
                    ' MouseNewPos is computed the same way in all three branches. MouseCurrentPos
                    ' therefore always gets the real pointer point, even when the piece was pushed
                    ' rather than placed.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle26_5.Top + 1
                    triangle26_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle26_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle26_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle26_6.
    ''' </summary>
    Private Sub triangle26_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle26_6.MouseMoveEvent

        triangle26_6.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle26_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' In the edge branches formPos and MouseCurrentPos differ along the pushed
                    ' axis. With Top 0 and the pointer at (30, 90), formPos becomes (30, 1) while
                    ' MouseCurrentPos becomes (30, 90).
                    formNewPos.Y = triangle26_6.Top + 1
                    triangle26_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle26_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle26_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle26_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as triangle24_1, applied to triangle27_1, the only piece whose name starts
    ''' with 27.
    ''' </summary>
    Private Sub triangle27_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle27_1.MouseMoveEvent

        triangle27_1.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                If triangle27_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle27_1.Top + 1
                    triangle27_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle27_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle27_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle27_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' As in every handler, the whole-form repaint happens only here, in the
                        ' free-drag case, never while a piece is being pushed off an edge.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub
End Class
