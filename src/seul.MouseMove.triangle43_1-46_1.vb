Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'Une variable pour détecter si la sourie a été bien cliqué et pressé
    'Une paire de coordonnées X,Y pour contenir l'emplacement actuelle de la sourie
    'Une paire de coordonnées X,Y pour contenir l'emplacement express de la sourie
    'Une paire de coordonnées X,Y pour contenir l'emplacement actuelle du formulaire
    'Une paire de coordonnées X,Y pour contenir l'emplacement express du formulaire

    ''' <summary>
    ''' Runs for every pointer move over triangle43_1, and BringToFront runs before any button
    ''' check, so passing over a piece raises it above the others. The piece moves only when
    ''' e.button is 1 (the left button) and _mouseDown is also True. The other triangle handlers
    ''' below repeat this body, so a change to the drag rules has to be made in each of them.
    ''' </summary>
    Private Sub triangle43_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_1.MouseMoveEvent
        'ramene à la FG
        triangle43_1.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                ' The top check comes before the left check. A piece that is past both limits
                ' takes only this branch, and its X still follows the pointer. The limit is
                ' Panel1's top edge, 0, where the piece's Top is measured.
                If triangle43_1.Top <= 1 Then
                    ' MousePosition is Control.MousePosition in screen coordinates. It is read
                    ' when this line runs, not taken from e, and converted to Panel1's.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y steps one pixel down from the piece's own Top instead of
                    ' following the pointer. For example, a piece whose Top is
                    ' 0 is caught by the check (0 <= 1), and goes to 1.
                    formNewPos.Y = triangle43_1.Top + 1
                    ' Location takes the whole Point, so X and Y change in one assignment.
                    triangle43_1.Location = formNewPos
                    ' formPos and MouseCurrentPos keep the last placed position and pointer
                    ' position. Every branch sets them the same way.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_1.Left <= 1 Then
                    ' This branch is reached only when the piece is below the top limit.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X steps one pixel right from the piece's own Left, while Y follows
                    ' the pointer. For example, a piece whose Left is 0 is
                    ' caught (0 <= 1), and goes to 1.
                    formNewPos.X = triangle43_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free move: the piece's top-left corner goes straight to the pointer
                    ' position. There is no offset for where on the piece it was grabbed.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Only the free-move branch repaints the whole form. The two edge branches
                    ' rely on the Location change alone.
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle43_2. The top check still
    ''' wins over the left check.
    ''' </summary>
    Private Sub triangle43_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_2.MouseMoveEvent
        'ramene à la FG
        triangle43_2.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle43_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_2.Top + 1
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every handler, only this free-move branch calls Refresh().
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle43_3.
    ''' </summary>
    Private Sub triangle43_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_3.MouseMoveEvent
        'ramene à la FG
        triangle43_3.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle43_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_3.Top + 1
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle43_4.
    ''' </summary>
    Private Sub triangle43_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_4.MouseMoveEvent
        'ramene à la FG
        triangle43_4.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle43_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step starts from this piece's own Top.
                    formNewPos.Y = triangle43_4.Top + 1
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle43_5.
    ''' </summary>
    Private Sub triangle43_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_5.MouseMoveEvent
        'ramene à la FG
        triangle43_5.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle43_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_5.Top + 1
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle43_6.
    ''' </summary>
    Private Sub triangle43_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle43_6.MouseMoveEvent
        'ramene à la FG
        triangle43_6.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle43_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_6.Top + 1
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle43_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle44_1.
    ''' </summary>
    Private Sub triangle44_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_1.MouseMoveEvent
        'ramene à la FG
        triangle44_1.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle44_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_1.Top + 1
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle44_2.
    ''' </summary>
    Private Sub triangle44_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_2.MouseMoveEvent
        'ramene à la FG
        triangle44_2.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle44_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_2.Top + 1
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle44_3.
    ''' </summary>
    Private Sub triangle44_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_3.MouseMoveEvent
        'ramene à la FG
        triangle44_3.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle44_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_3.Top + 1
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle44_4.
    ''' </summary>
    Private Sub triangle44_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_4.MouseMoveEvent
        'ramene à la FG
        triangle44_4.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle44_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_4.Top + 1
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle44_5.
    ''' </summary>
    Private Sub triangle44_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_5.MouseMoveEvent
        'ramene à la FG
        triangle44_5.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle44_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_5.Top + 1
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle44_6.
    ''' </summary>
    Private Sub triangle44_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle44_6.MouseMoveEvent
        'ramene à la FG
        triangle44_6.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle44_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_6.Top + 1
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle44_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle44_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle45_1.
    ''' </summary>
    Private Sub triangle45_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_1.MouseMoveEvent
        'ramene à la FG
        triangle45_1.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle45_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_1.Top + 1
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle45_2.
    ''' </summary>
    Private Sub triangle45_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_2.MouseMoveEvent
        'ramene à la FG
        triangle45_2.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle45_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_2.Top + 1
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle45_3.
    ''' </summary>
    Private Sub triangle45_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_3.MouseMoveEvent
        'ramene à la FG
        triangle45_3.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle45_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_3.Top + 1
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle45_4.
    ''' </summary>
    Private Sub triangle45_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_4.MouseMoveEvent
        'ramene à la FG
        triangle45_4.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle45_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_4.Top + 1
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle45_5.
    ''' </summary>
    Private Sub triangle45_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_5.MouseMoveEvent
        'ramene à la FG
        triangle45_5.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle45_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_5.Top + 1
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle45_6.
    ''' </summary>
    Private Sub triangle45_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle45_6.MouseMoveEvent
        'ramene à la FG
        triangle45_6.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                If triangle45_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_6.Top + 1
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle45_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle45_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same drag rules as the triangle43_1 handler, applied to triangle46_1. Any piece declared
    ''' above needs a handler of this shape to be draggable.
    ''' </summary>
    Private Sub triangle46_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle46_1.MouseMoveEvent
        'ramene à la FG
        triangle46_1.BringToFront()
        'vérifier si le boutton gauche de la sourie est cliqué
        If e.button = 1 Then
            'vérifiez si la sourie a été déjà pressé
            If _mouseDown Then
                ' The limits compare this piece's Top and Left with Panel1's top and left edges plus
                ' one pixel.
                If triangle46_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle46_1.Top + 1
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle46_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle46_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle46_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub
End Class
