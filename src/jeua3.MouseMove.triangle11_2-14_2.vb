' Lets the user drag triangle pieces around Panel1 with the mouse, with one MouseMove handler per
' piece and the same body in each. A handler first raises its piece above its siblings. It moves
' the piece only while e.button equals 1 and the shared _mouseDown flag is set. The pointer's
' current screen position, converted to Panel1 client coordinates, becomes the piece's new
' Location, except near the top or left edge, where the piece is stepped one pixel inward on that
' axis instead of following the pointer. Every handler writes the same shared fields (MouseNewPos,
' formNewPos, formPos, MouseCurrentPos), so whichever piece moved last leaves its values there.
Partial Public Class jeua3
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Relocates triangle11_2 to follow the pointer while a drag is in progress. It takes the
  ''' position from Control.MousePosition rather than from the event arguments, so the result is the
  ''' pointer's position when the handler runs, expressed relative to Panel1.
  ''' </summary>
  Private Sub triangle11_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_2.MouseMoveEvent
    ' Runs before any button or drag check, so even moving over the piece with no button pressed
    ' raises it above the other controls in its container.
    triangle11_2.BringToFront()
    ' The test is an exact equality, not a bit test, so a move with a different button, or with
    ' this value combined with another button, falls through and leaves the piece where it is.
    If e.button = 1 Then
      ' Both conditions must hold: the button value carried by the event and the form-level
      ' _mouseDown flag, which this handler only reads and never sets.
      If _mouseDown Then
        ' The edge test allows one pixel of slack: a piece whose Top is 1 or
        ' less takes this branch.
        If triangle11_2.Top <= 1 Then
          ' PointToClient turns the screen position into Panel1 coordinates, so the new Location
          ' is measured from Panel1's client origin. A pointer above or left of the panel gives
          ' negative values here.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          ' Y is stepped from the piece's own Top, not from the pointer, so it grows by one
          ' per move event while the piece stays in this branch. Example: the piece at (50, 0) and
          ' pointer (80, 0) give a new Location of (80, 1).
          formNewPos.Y = triangle11_2.Top + 1
          triangle11_2.Location = formNewPos
          ' formPos and MouseCurrentPos are assigned in every branch of every handler here but are
          ' not read in this file. They end up holding the last placed position and the last
          ' pointer position.
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle11_2.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          ' Example: the piece at (1, 60) and pointer (0, 90) give a new Location of (2, 90).
          formNewPos.X = triangle11_2.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle11_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Free-move branch: neither Top nor Left is at 1 or below, so both coordinates come
          ' straight from the pointer.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          ' The pointer point is assigned directly as the top-left corner. Wherever the piece was
          ' grabbed, its corner jumps to the pointer. Example: a piece at (100, 100) grabbed 20
          ' pixels in, with the pointer at (120, 120), moves to (120, 120).
          triangle11_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          ' Only this branch calls Me.Refresh(). The two edge branches change Location without
          ' forcing a repaint of the whole form.
          Me.Refresh()
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Same drag rules as triangle11_2, applied to triangle11_3: raise it, then move it only for
  ''' button value 1 while _mouseDown is set.
  ''' </summary>
  Private Sub triangle11_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_3.MouseMoveEvent
    triangle11_3.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' Edge branch for the top: Y is taken from the piece itself, not the pointer. Example: Top
        ' 0 and pointer (75, -10) place the piece at (75, 1), even though the pointer is above the
        ' panel.
        If triangle11_3.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle11_3.Top + 1
          triangle11_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle11_3.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle11_3.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle11_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Both axes follow the pointer. If the pointer is above the panel, Y goes negative, and
          ' the next move event then takes the top branch and steps up from that negative Top.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle11_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle11_4, with the same body as the other pieces; only the control it reads
  ''' and moves differs.
  ''' </summary>
  Private Sub triangle11_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_4.MouseMoveEvent
    triangle11_4.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' Example of the one-pixel slack: Top 1 still counts as the edge, so the piece at (60, 1)
        ' with the pointer at (90, 30) goes to (90, 2) instead of (90, 30).
        If triangle11_4.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle11_4.Top + 1
          triangle11_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle11_4.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle11_4.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle11_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' A change to the placement rule here has to be copied into every handler, because each
          ' piece has its own copy of this body.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle11_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle11_5; it shares formNewPos and the other position fields with every other
  ''' piece's handler.
  ''' </summary>
  Private Sub triangle11_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_5.MouseMoveEvent
    triangle11_5.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle11_5.Top <= 1 Then
          ' formNewPos is shared, but each branch sets both X and Y before assigning Location, so
          ' no coordinate from another piece's drag leaks into this one.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle11_5.Top + 1
          triangle11_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle11_5.Left <= 1 Then
          ' Example: the piece at (-3, 20) with the pointer at (200, 70) goes to (-2, 70). A piece
          ' past the left edge creeps right one pixel per event regardless of where the pointer is
          ' horizontally.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle11_5.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle11_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle11_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle11_6, following the same raise, check, and place sequence.
  ''' </summary>
  Private Sub triangle11_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_6.MouseMoveEvent
    triangle11_6.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' While Top stays at 1 or below, each event adds exactly one to Y. Climbing from Top -4
        ' back to 2 therefore takes six move events, during which X keeps tracking the pointer.
        If triangle11_6.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle11_6.Top + 1
          triangle11_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle11_6.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle11_6.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle11_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Example: the pointer at screen (500, 400) with Panel1's client origin at screen (300,
          ' 250) gives (200, 150) here, and the piece is placed at (200, 150).
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle11_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle12_1, the first piece of the next group, using the same drag logic.
  ''' </summary>
  Private Sub triangle12_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_1.MouseMoveEvent
    triangle12_1.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' The top test uses the piece's current Top before this event moves it, so the branch is
        ' chosen from where the piece already sits, not from where the pointer is now.
        If triangle12_1.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle12_1.Top + 1
          triangle12_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle12_1.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle12_1.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle12_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Free move: both new coordinates come from the pointer.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle12_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle12_2; nothing here tells which piece is the active one, so each piece's
  ''' handler moves only itself.
  ''' </summary>
  Private Sub triangle12_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_2.MouseMoveEvent
    triangle12_2.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' Example: Top 1 and Left 1 together take this branch. With the pointer at (0, 0), the
        ' piece moves to (0, 2), and the next event then finds Left 0 if Top has passed 1.
        If triangle12_2.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle12_2.Top + 1
          triangle12_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle12_2.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle12_2.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle12_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle12_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle12_3, identical in structure to the others.
  ''' </summary>
  Private Sub triangle12_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_3.MouseMoveEvent
    triangle12_3.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle12_3.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle12_3.Top + 1
          triangle12_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle12_3.Left <= 1 Then
          ' The pointer's X is ignored in this branch. Even if the pointer is far to the right,
          ' the piece moves only one pixel right per event until Left passes 1.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle12_3.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle12_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle12_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle12_4, with the same edge stepping and free-move placement as the other
  ''' pieces.
  ''' </summary>
  Private Sub triangle12_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_4.MouseMoveEvent
    triangle12_4.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle12_4.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle12_4.Top + 1
          triangle12_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle12_4.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle12_4.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle12_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Example: the pointer at client (2, 2) gives Location (2, 2). The next event finds Top
          ' 2 and Left 2, so it stays in this free branch.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle12_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle12_5; it behaves like every other triangle handler.
  ''' </summary>
  Private Sub triangle12_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_5.MouseMoveEvent
    triangle12_5.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' Example: the piece at (10, 0) with the pointer at (12, 300) goes to (12, 1). Y ignores
        ' the pointer's 300 until the piece's Top exceeds 1.
        If triangle12_5.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle12_5.Top + 1
          triangle12_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle12_5.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle12_5.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle12_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle12_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle12_6; the last piece of this group, with the same body.
  ''' </summary>
  Private Sub triangle12_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_6.MouseMoveEvent
    triangle12_6.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle12_6.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle12_6.Top + 1
          triangle12_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle12_6.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle12_6.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle12_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Because Me.Refresh() follows only here, every free-move event repaints the whole form,
          ' not just this piece.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle12_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle13_1, starting the next group of pieces with the same drag rules.
  ''' </summary>
  Private Sub triangle13_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_1.MouseMoveEvent
    triangle13_1.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' Edge steps are always +1, never toward the pointer, so a piece at the edge cannot be
        ' pulled further out through these branches.
        If triangle13_1.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle13_1.Top + 1
          triangle13_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle13_1.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle13_1.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle13_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle13_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle13_2; raising and moving apply only to this control.
  ''' </summary>
  Private Sub triangle13_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_2.MouseMoveEvent
    triangle13_2.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle13_2.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle13_2.Top + 1
          triangle13_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle13_2.Left <= 1 Then
          ' Example: the piece at (1, 1) has Top 1, so it takes the top branch before this one.
          ' The left branch needs Top of at least 2.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle13_2.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle13_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle13_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle13_3, the same as the others apart from the control it moves.
  ''' </summary>
  Private Sub triangle13_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_3.MouseMoveEvent
    triangle13_3.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle13_3.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle13_3.Top + 1
          triangle13_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle13_3.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle13_3.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle13_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Example: the pointer at client (-5, 80) gives Location (-5, 80). The next event then
          ' sees Left -5 and steps X to -4.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle13_3.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle13_4, with the same logic as its siblings.
  ''' </summary>
  Private Sub triangle13_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_4.MouseMoveEvent
    triangle13_4.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' Example: Top -1 with the pointer at (33, 44) places the piece at (33, 0), and the
        ' following event at (33, 1).
        If triangle13_4.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle13_4.Top + 1
          triangle13_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle13_4.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle13_4.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle13_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle13_4.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle13_5; it writes the same shared position fields as every other piece's
  ''' handler.
  ''' </summary>
  Private Sub triangle13_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_5.MouseMoveEvent
    triangle13_5.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle13_5.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle13_5.Top + 1
          triangle13_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle13_5.Left <= 1 Then
          ' Example: the piece at (0, 90) with the pointer at (150, 10) goes to (1, 10). The piece
          ' follows the pointer vertically but not horizontally.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle13_5.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle13_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle13_5.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle13_6, ending this group with the same body.
  ''' </summary>
  Private Sub triangle13_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_6.MouseMoveEvent
    triangle13_6.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle13_6.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle13_6.Top + 1
          triangle13_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle13_6.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle13_6.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle13_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' The pointer position is read afresh from Control.MousePosition, so skipped or merged
          ' move events do not accumulate error; each placement depends only on where the pointer
          ' is now.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle13_6.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle14_1, with the same drag behaviour as every other piece.
  ''' </summary>
  Private Sub triangle14_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_1.MouseMoveEvent
    triangle14_1.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        If triangle14_1.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle14_1.Top + 1
          triangle14_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle14_1.Left <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle14_1.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle14_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          ' Free branch: the new position is the pointer's position in Panel1, and formPos is left
          ' equal to it.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle14_1.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          Me.Refresh()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handler for triangle14_2, the last piece here, sharing all rules and fields with the handlers
  ''' above.
  ''' </summary>
  Private Sub triangle14_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_2.MouseMoveEvent
    triangle14_2.BringToFront()
    If e.button = 1 Then
      If _mouseDown Then
        ' Example: the piece at (300, 0) with the pointer at (310, 0) goes to (310, 1), then to
        ' (x, 2) on the next event, after which it follows the pointer freely if Left is above 1.
        If triangle14_2.Top <= 1 Then
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = triangle14_2.Top + 1
          triangle14_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        ElseIf triangle14_2.Left <= 1 Then
          ' Example: Left 0 and pointer (400, 25) give (1, 25). The piece reaches the free branch
          ' after two more events, once Left is 2.
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = triangle14_2.Left + 1
          formNewPos.Y = MouseNewPos.Y
          triangle14_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
        Else
          MouseNewPos = Panel1.PointToClient(Control.MousePosition)
          formNewPos.X = MouseNewPos.X
          formNewPos.Y = MouseNewPos.Y
          triangle14_2.Location = formNewPos
          formPos = formNewPos
          MouseCurrentPos = MouseNewPos
          ' The repaint is last, after Location and both tracking fields are set, so the refreshed
          ' form shows the piece at its new place.
          Me.Refresh()
        End If
      End If
    End If
  End Sub

End Class
