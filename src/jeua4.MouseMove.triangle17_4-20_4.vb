Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    '  Forme mouvante

    '17.4

    Private Sub triangle17_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_4.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle17_4.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' BringToFront above runs before any button test, so just passing the cursor over a
            ' piece raises it. Moving the piece also needs a button value of exactly 1 and
            ' _mouseDown set.
            If _mouseDown Then
                ' The top edge is tested before the left edge, so a piece touching both is only
                ' pushed down on this event. The branch fires while the piece's Top, measured
                ' inside its parent, is 1 or less.
                If triangle17_4.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' X still follows the cursor, but Y ignores it, so dragging upward cannot
                    ' carry the piece past the edge.
                    formNewPos.X = MouseNewPos.X
                    ' The piece moves one pixel per move event. Starting from Top = 0,
                    ' two events give 2.
                    formNewPos.Y = triangle17_4.Top + 1
                    ' Setting Location moves the piece right away, even without the Refresh used
                    ' in the free branch.
                    triangle17_4.Location = formNewPos
                    ' formPos and MouseCurrentPos end every branch equal to the placed location
                    ' and the cursor sample.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_4.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' This mirrors the top case, with X growing by one per event and Y following
                    ' the cursor. From Left = 0, two events give 2.
                    formNewPos.X = triangle17_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    ' Control.MousePosition is converted from screen coordinates to the parent's. A
                    ' cursor at (300, 200) in the parent puts the piece's top-left corner at (300, 200)
                    ' there, wherever inside the piece it was grabbed.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free-follow branch repaints the whole form. The edge branches leave
                    ' redrawing to the Location change.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    '17.5

    Private Sub triangle17_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_5.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle17_5.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle17_5 follows the same rules as triangle17_4. It moves only while _mouseDown
            ' is True and the button value is 1, and hovering alone still raises it.
            If _mouseDown Then
                ' The top edge wins over the left edge. Y then steps up by one from this
                ' piece's Top.
                If triangle17_5.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_5.Top + 1
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_5.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle17_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free-follow branch repaints the form.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    '17.6

    Private Sub triangle17_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle17_6.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle17_6.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle17_6 follows the same drag rules. Moves need _mouseDown and a button value
            ' of 1, while BringToFront runs on any move.
            If _mouseDown Then
                ' The top test comes first. The left branch is reached only when the piece is
                ' below Top 1.
                If triangle17_6.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle17_6.Top + 1
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle17_6.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle17_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle17_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '18.1

    Private Sub triangle18_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_1.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle18_1.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle18_1 follows the same rules. Nothing moves unless _mouseDown is True and the
            ' button value is 1.
            If _mouseDown Then
                ' At the top edge, Y grows by one per event from the piece's own
                ' Top.
                If triangle18_1.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_1.Top + 1
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_1.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle18_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '18.2

    Private Sub triangle18_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_2.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle18_2.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle18_2 follows the same rules, with the drag gated by _mouseDown and a button
            ' value of 1.
            If _mouseDown Then
                ' The top edge is checked before the left edge, one pixel per event.
                If triangle18_2.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_2.Top + 1
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_2.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle18_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '18.3

    Private Sub triangle18_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_3.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle18_3.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle18_3 follows the same rules. Hovering raises it, but only a button value of
            ' 1 with _mouseDown set moves it.
            If _mouseDown Then
                ' The top edge has priority. The push comes from the piece's own Top.
                If triangle18_3.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_3.Top + 1
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_3.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle18_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '18.4

    Private Sub triangle18_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_4.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle18_4.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle18_4 follows the same drag rules, gated by _mouseDown and a button value of
            ' 1.
            If _mouseDown Then
                ' Top comes first, then left. Each branch moves the piece by one pixel on the axis
                ' that does not follow the cursor.
                If triangle18_4.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_4.Top + 1
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_4.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle18_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '18.5

    Private Sub triangle18_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_5.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle18_5.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle18_5 follows the same rules. Nothing moves without _mouseDown and a button
            ' value of 1.
            If _mouseDown Then
                ' The top edge wins over the left edge. In that branch Y is never taken from the
                ' cursor.
                If triangle18_5.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_5.Top + 1
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_5.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle18_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '18.6

    Private Sub triangle18_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle18_6.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle18_6.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle18_6 follows the same rules. The drag needs _mouseDown and a button value of
            ' 1, and hovering still raises the piece.
            If _mouseDown Then
                ' Top before left, one pixel per event, with the top branch building on the
                ' piece's own Top.
                If triangle18_6.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle18_6.Top + 1
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle18_6.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle18_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle18_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '19.1

    Private Sub triangle19_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_1.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle19_1.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle19_1 follows the same drag rules, gated by _mouseDown and a button value of
            ' 1.
            If _mouseDown Then
                ' The top test has priority. A piece at both edges is pushed down only.
                If triangle19_1.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_1.Top + 1
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_1.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle19_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    '19.2

    Private Sub triangle19_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_2.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle19_2.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle19_2 follows the same rules. Moves happen only with _mouseDown set and a
            ' button value of 1.
            If _mouseDown Then
                ' The top edge is checked first, then the left, each adding one pixel per event.
                If triangle19_2.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_2.Top + 1
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_2.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle19_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '19.3

    Private Sub triangle19_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_3.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle19_3.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle19_3 follows the same rules, with the drag gated by _mouseDown and a button
            ' value of 1.
            If _mouseDown Then
                ' At the top edge, X follows the cursor while Y steps by one from the
                ' piece's own Top.
                If triangle19_3.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_3.Top + 1
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_3.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle19_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '19.4

    Private Sub triangle19_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_4.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle19_4.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle19_4 follows the same rules. Hovering raises it, and moving it needs
            ' _mouseDown and a button value of 1.
            If _mouseDown Then
                ' Top before left. Only the free-follow branch below repaints the form.
                If triangle19_4.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_4.Top + 1
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_4.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle19_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    '19.5

    Private Sub triangle19_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_5.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle19_5.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle19_5 follows the same drag rules, gated by _mouseDown and a button value of
            ' 1.
            If _mouseDown Then
                ' The top edge wins over the left edge, pushing one pixel per event.
                If triangle19_5.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_5.Top + 1
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_5.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle19_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '19.6

    Private Sub triangle19_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle19_6.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle19_6.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle19_6 follows the same rules. Nothing moves unless _mouseDown is True and the
            ' button value is 1.
            If _mouseDown Then
                ' The top test comes first. Its Y starts from the piece's own Top.
                If triangle19_6.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle19_6.Top + 1
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle19_6.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle19_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle19_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '20.1

    Private Sub triangle20_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_1.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle20_1.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle20_1 follows the same rules, with the drag gated by _mouseDown and a button
            ' value of 1.
            If _mouseDown Then
                ' Top before left. In the edge branches one axis steps by one pixel instead of
                ' following the cursor.
                If triangle20_1.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_1.Top + 1
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_1.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle20_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '20.2

    Private Sub triangle20_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_2.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle20_2.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle20_2 follows the same rules. Hovering raises it, and moving it needs
            ' _mouseDown and a button value of 1.
            If _mouseDown Then
                ' The top edge has priority over the left edge, one pixel per event.
                If triangle20_2.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_2.Top + 1
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_2.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle20_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '20.3

    Private Sub triangle20_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_3.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle20_3.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle20_3 follows the same drag rules, gated by _mouseDown and a button value of
            ' 1.
            If _mouseDown Then
                ' The top test comes first. The push builds on the piece's own Top.
                If triangle20_3.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_3.Top + 1
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_3.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle20_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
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

    '20.4

    Private Sub triangle20_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_4.MouseMoveEvent
        ' Avance la forme au premier plan
        triangle20_4.BringToFront()

        ' Clic = grab, avec le bouton gauche de la souris
        If e.button = 1 Then
            ' triangle20_4 follows the same rules. Moves need _mouseDown and a button value of 1,
            ' while BringToFront runs on any move.
            If _mouseDown Then
                ' Top wins over left. Each edge branch adds one pixel per event, and only the free
                ' branch repaints.
                If triangle20_4.Top <= 1 Then
                    '  Haut :
                    ' Vers le bas
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle20_4.Top + 1
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_4.Left <= 1 Then
                    '  Gauche :
                    ' Vers la droite
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = triangle20_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    '  Autres parois : on continue de suivre
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
