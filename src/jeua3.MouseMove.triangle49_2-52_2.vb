Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drags triangle49_2 with the left button. The top-edge test runs before the left-edge test,
    ''' so a piece touching both edges is only nudged down on that event.
    ''' </summary>
    Private Sub triangle49_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_2.MouseMoveEvent
        ' This runs on every move event, even with no button pressed, so merely hovering over a
        ' piece puts it above the others.
        triangle49_2.BringToFront()
        ' Button value 1 is the left button; with other or combined buttons the piece does not
        ' move.
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                ' The piece counts as touching the top when its Top is at most Panel1's top (0)
                ' plus 1.
                If triangle49_2.Top <= 1 Then
                    ' The cursor is read again here rather than taken from the event arguments.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Only Y is nudged, and from the piece's own Top, not from the cursor. With
                    ' Top at 0, successive events give 1, 2 while X follows the
                    ' cursor, so the piece creeps down one pixel per event until the test no
                    ' longer holds.
                    formNewPos.Y = triangle49_2.Top + 1
                    ' Location is set straight from the cursor position with no offset, so the
                    ' point where the piece was grabbed is not kept.
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle49_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Mirror of the top case: X grows by one pixel per event from the piece's own Left
                    ' while Y follows the cursor, for example 0, 1, 2.
                    formNewPos.X = triangle49_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' In the free case both coordinates come from the cursor, so any earlier nudge
                    ' offset is dropped.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    ' Only the free-move branch repaints the whole form; the two nudge branches
                    ' rely on the Location change alone.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle49_3 by the same rule as triangle49_2: raise, then top nudge, left nudge or
    ''' free follow.
    ''' </summary>
    Private Sub triangle49_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_3.MouseMoveEvent
        triangle49_3.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle49_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_3.Top + 1
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle49_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle49_4 by the same rule as triangle49_2; the top-edge test has priority over the
    ''' left-edge test.
    ''' </summary>
    Private Sub triangle49_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_4.MouseMoveEvent
        triangle49_4.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle49_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_4.Top + 1
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle49_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle49_5 by the same rule as triangle49_2; nothing moves unless e.button = 1 and
    ''' _mouseDown is True.
    ''' </summary>
    Private Sub triangle49_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_5.MouseMoveEvent
        triangle49_5.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle49_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_5.Top + 1
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle49_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle49_6 by the same rule as triangle49_2; only the free branch calls Refresh.
    ''' </summary>
    Private Sub triangle49_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle49_6.MouseMoveEvent
        triangle49_6.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle49_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle49_6.Top + 1
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle49_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle49_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle49_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle50_1 by the same rule as triangle49_2; nudges add 1 to its own Top or Left.
    ''' </summary>
    Private Sub triangle50_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_1.MouseMoveEvent
        triangle50_1.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle50_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_1.Top + 1
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle50_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle50_2 by the same rule as triangle49_2: raise, then top nudge, left nudge or
    ''' free follow.
    ''' </summary>
    Private Sub triangle50_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_2.MouseMoveEvent
        triangle50_2.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle50_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_2.Top + 1
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle50_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle50_3 by the same rule as triangle49_2; the top-edge test has priority over the
    ''' left-edge test.
    ''' </summary>
    Private Sub triangle50_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_3.MouseMoveEvent
        triangle50_3.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle50_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_3.Top + 1
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle50_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle50_4 by the same rule as triangle49_2; nothing moves unless e.button = 1 and
    ''' _mouseDown is True.
    ''' </summary>
    Private Sub triangle50_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_4.MouseMoveEvent
        triangle50_4.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle50_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_4.Top + 1
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle50_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle50_5 by the same rule as triangle49_2; only the free branch calls Refresh.
    ''' </summary>
    Private Sub triangle50_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_5.MouseMoveEvent
        triangle50_5.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle50_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_5.Top + 1
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle50_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle50_6 by the same rule as triangle49_2; nudges add 1 to its own Top or Left.
    ''' </summary>
    Private Sub triangle50_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle50_6.MouseMoveEvent
        triangle50_6.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle50_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle50_6.Top + 1
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle50_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle50_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle50_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle51_1 by the same rule as triangle49_2: raise, then top nudge, left nudge or
    ''' free follow.
    ''' </summary>
    Private Sub triangle51_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_1.MouseMoveEvent
        triangle51_1.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle51_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_1.Top + 1
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle51_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle51_2 by the same rule as triangle49_2; the top-edge test has priority over the
    ''' left-edge test.
    ''' </summary>
    Private Sub triangle51_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_2.MouseMoveEvent
        triangle51_2.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle51_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_2.Top + 1
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle51_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle51_3 by the same rule as triangle49_2; nothing moves unless e.button = 1 and
    ''' _mouseDown is True.
    ''' </summary>
    Private Sub triangle51_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_3.MouseMoveEvent
        triangle51_3.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle51_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_3.Top + 1
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle51_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle51_4 by the same rule as triangle49_2; only the free branch calls Refresh.
    ''' </summary>
    Private Sub triangle51_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_4.MouseMoveEvent
        triangle51_4.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle51_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_4.Top + 1
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle51_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle51_5 by the same rule as triangle49_2; nudges add 1 to its own Top or Left.
    ''' </summary>
    Private Sub triangle51_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_5.MouseMoveEvent
        triangle51_5.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle51_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_5.Top + 1
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle51_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle51_6 by the same rule as triangle49_2: raise, then top nudge, left nudge or
    ''' free follow.
    ''' </summary>
    Private Sub triangle51_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle51_6.MouseMoveEvent
        triangle51_6.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle51_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle51_6.Top + 1
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle51_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle51_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle51_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle52_1 by the same rule as triangle49_2; the top-edge test has priority over the
    ''' left-edge test.
    ''' </summary>
    Private Sub triangle52_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_1.MouseMoveEvent
        triangle52_1.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle52_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_1.Top + 1
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle52_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle52_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle52_2 by the same rule as triangle49_2; nothing moves unless e.button = 1 and
    ''' _mouseDown is True.
    ''' </summary>
    Private Sub triangle52_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle52_2.MouseMoveEvent
        triangle52_2.BringToFront()
        If e.button = 1 Then 'si bouton gauche enfonce
            If _mouseDown = True Then
                If triangle52_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle52_2.Top + 1
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                ElseIf triangle52_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle52_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle52_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos 'la position courante est la nouvelle position
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
