Imports AxTransPicture

Partial Public Class jeua4
  Inherits System.Windows.Forms.Form


#Region "Déplacement Triangle39/ 5"

  ''' <summary>
  ''' Drags triangle39_5. On each mouse move with the left button held, the piece's top-left corner
  ''' follows the cursor. Near the top or left edge, the piece is instead nudged one pixel inward
  ''' per event.
  ''' </summary>
  Private Sub triangle39_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_5.MouseMoveEvent

    ' This runs before the button test, so just passing the cursor over the piece raises it above
    ' the others.
    triangle39_5.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    ' 1 is the left button; any other button, or none, leaves the piece where it is.
    If e.button = 1 Then

      If _mouseDown Then
        ' The top test comes first, so a piece at both the top and the left edge gets only the
        ' downward nudge, while X keeps following the cursor.
        If triangle39_5.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          ' Y is the piece's own Top plus one, not the cursor's Y. With the piece
          ' at (250, 0) and the cursor at (260, 0), the piece goes to (260, 1). Each further
          ' event at the edge adds another pixel.
          formNewPos.Y = triangle39_5.Top + 1
          triangle39_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle39_5.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          ' X is nudged the same way: the piece at (1, 90) with the cursor at (0, 95) gives (2,
          ' 95).
          formNewPos.X = triangle39_5.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle39_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Control.MousePosition is read in Panel1's coordinates. The piece's top-left corner is set to
          ' that point as it stands, with no offset for where the piece was grabbed.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle39_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          ' The two edge branches above do not call Refresh; only a free move repaints the form
          ' here.
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle39/ 6"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle39_6.
  ''' </summary>
  Private Sub triangle39_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_6.MouseMoveEvent

    triangle39_6.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        ' Top is tested before Left, so in the corner only the downward nudge applies.
        If triangle39_6.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle39_6.Top + 1
          triangle39_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle39_6.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle39_6.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle39_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle39_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle40 / 1"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle40_1, except that a free move repaints the
  ''' form twice.
  ''' </summary>
  Private Sub triangle40_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_1.MouseMoveEvent

    triangle40_1.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle40_1.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle40_1.Top + 1
          triangle40_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle40_1.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle40_1.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle40_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Only this piece repaints before moving as well as after, so the form is first redrawn
          ' with the piece still at its old place.
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle40_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle40 / 2"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle40_2.
  ''' </summary>
  Private Sub triangle40_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_2.MouseMoveEvent

    triangle40_2.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle40_2.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          ' Starts from the piece's own Top.
          formNewPos.Y = triangle40_2.Top + 1
          triangle40_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle40_2.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle40_2.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle40_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle40_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle40 / 3"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle40_3.
  ''' </summary>
  Private Sub triangle40_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_3.MouseMoveEvent

    triangle40_3.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle40_3.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle40_3.Top + 1
          triangle40_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle40_3.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle40_3.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle40_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle40_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle40 / 4"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle40_4.
  ''' </summary>
  Private Sub triangle40_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_4.MouseMoveEvent

    triangle40_4.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle40_4.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle40_4.Top + 1
          triangle40_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle40_4.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle40_4.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle40_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle40_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle40 / 5"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle40_5.
  ''' </summary>
  Private Sub triangle40_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_5.MouseMoveEvent

    triangle40_5.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle40_5.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle40_5.Top + 1
          triangle40_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle40_5.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle40_5.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle40_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle40_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle40 / 6"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle40_6.
  ''' </summary>
  Private Sub triangle40_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_6.MouseMoveEvent

    triangle40_6.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle40_6.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle40_6.Top + 1
          triangle40_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle40_6.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle40_6.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle40_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle40_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle41 / 1"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle41_1.
  ''' </summary>
  Private Sub triangle41_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_1.MouseMoveEvent

    triangle41_1.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle41_1.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          ' One pixel per move event: the push inward depends on how many events arrive, not on
          ' how far the cursor travels.
          formNewPos.Y = triangle41_1.Top + 1
          triangle41_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle41_1.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle41_1.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle41_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle41_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle41 / 2"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle41_2.
  ''' </summary>
  Private Sub triangle41_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_2.MouseMoveEvent

    triangle41_2.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle41_2.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle41_2.Top + 1
          triangle41_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle41_2.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle41_2.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle41_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle41_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle41 / 3"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle41_3.
  ''' </summary>
  Private Sub triangle41_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_3.MouseMoveEvent

    triangle41_3.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle41_3.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle41_3.Top + 1
          triangle41_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle41_3.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle41_3.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle41_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle41_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle41 / 4"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle41_4.
  ''' </summary>
  Private Sub triangle41_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_4.MouseMoveEvent

    triangle41_4.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle41_4.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle41_4.Top + 1
          triangle41_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle41_4.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle41_4.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle41_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle41_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle41 / 5"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle41_5.
  ''' </summary>
  Private Sub triangle41_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_5.MouseMoveEvent

    triangle41_5.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle41_5.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle41_5.Top + 1
          triangle41_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle41_5.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle41_5.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle41_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle41_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle41 / 6"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle41_6.
  ''' </summary>
  Private Sub triangle41_6_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_6.MouseMoveEvent

    triangle41_6.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle41_6.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle41_6.Top + 1
          triangle41_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle41_6.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle41_6.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle41_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle41_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle42 / 1"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle42_1.
  ''' </summary>
  Private Sub triangle42_1_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_1.MouseMoveEvent

    triangle42_1.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle42_1.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle42_1.Top + 1
          triangle42_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle42_1.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle42_1.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle42_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle42_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle42 / 2"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle42_2.
  ''' </summary>
  Private Sub triangle42_2_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_2.MouseMoveEvent

    triangle42_2.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle42_2.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle42_2.Top + 1
          triangle42_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle42_2.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle42_2.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle42_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle42_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle42 / 3"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle42_3.
  ''' </summary>
  Private Sub triangle42_3_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_3.MouseMoveEvent

    triangle42_3.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle42_3.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle42_3.Top + 1
          triangle42_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle42_3.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle42_3.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle42_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle42_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle42 / 4"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle42_4.
  ''' </summary>
  Private Sub triangle42_4_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_4.MouseMoveEvent

    triangle42_4.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle42_4.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle42_4.Top + 1
          triangle42_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle42_4.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle42_4.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle42_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle42_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

#Region "Déplacement Triangle42 / 5"
  ''' <summary>
  ''' Same drag rules as triangle39_5, applied to triangle42_5. A change to the drag rules has to be
  ''' repeated in every handler, since each has its own copy.
  ''' </summary>
  Private Sub triangle42_5_MouseMoveEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_5.MouseMoveEvent

    triangle42_5.BringToFront() 'met le triangle devant les autres pour qu'il puisse passer au dessus du triangle devant lequel il se trouve
    If e.button = 1 Then

      If _mouseDown Then
        If triangle42_5.Top <= 1 Then 'Bord en haut
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)   'déplacement vers le bas
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle42_5.Top + 1
          triangle42_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle42_5.Left <= 1 Then 'Bord à gauche
          MouseNewPos = Panel1.PointToClient(Control.MousePosition) 'déplacement vers la droite
          formNewPos.X = triangle42_5.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle42_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle42_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()  ' sollicite les triangles en-dessous pour les apparitions (Figure 42 en particulier)
        End If
      End If

    End If
  End Sub
#End Region

End Class
