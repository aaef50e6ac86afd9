' Lets the user drag the triangle pieces triangle20_5 through triangle23_5 with the mouse. Each
' piece has its own MouseMoveEvent handler with the same logic. Every handler first raises its
' piece to the front. Then, while e.button is 1 and the form's _mouseDown flag is True, it
' converts the screen cursor position into Panel1 client coordinates and places the piece's
' top-left corner there. A piece whose Top or Left is 1 or less is instead stepped one pixel
' inward on that axis per event, while the other axis tracks the cursor. All handlers overwrite
' the same form fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so those fields only
' reflect the piece moved most recently.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

''' <summary>
''' Runs for every MouseMoveEvent raised by the triangle20_5 TransPicture control, with the button
''' state in e.button. It repositions only triangle20_5 and never reads sender, so every other piece
''' needs its own handler with its own Handles clause.
''' </summary>
Private Sub triangle20_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_5.MouseMoveEvent
        ' Runs on every move event, before the button test, so just hovering over this piece puts
        ' it above any overlapping sibling. During a drag it keeps the moving piece on top of the
        ' pieces it passes over.
        triangle20_5.BringToFront()

' Only the exact value 1 lets the piece move. Any other value leaves it where it is, although it
' has already been brought to the front above.
If (e.button = 1) Then
            ' _mouseDown is a form-level flag that these handlers only read, never set or clear.
            ' While it is False, moving with button 1 held does nothing beyond the BringToFront
            ' call.
            If (_mouseDown) Then
                ' The top test runs first, so a piece near both the top and the left edge takes
                ' only this branch, and its X keeps following the cursor. The limit allows one
                ' pixel of slack: a Top of 1 still counts as at the edge.
                If triangle20_5.Top <= 1 Then
                    ' MousePosition is in screen coordinates, and PointToClient turns it into
                    ' Panel1 client coordinates; these are the values written to Location. The
                    ' cursor point becomes the piece's top-left corner with no grab offset, so a
                    ' piece grabbed in its middle jumps until its corner sits under the cursor.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The Y step starts from this piece's own Top. Example: with the piece at (200, 0) and
                    ' the mouse at (350, 0), the piece goes to (350, 1), and the next event in
                    ' this branch gives (mouse X, 2).
                    formNewPos.Y = (triangle20_5.Top) + 1
                    triangle20_5.Location = formNewPos
                    ' formPos and MouseCurrentPos are updated in every branch but read by none of
                    ' these handlers. They keep the last placed location and the last cursor point
                    ' in form fields shared by all pieces.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_5.Left <= 1 Then
                    ' Reached only when Top is 2 or more. A Left of 1 or less, negative values
                    ' included, then selects the one-pixel X step below.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Same rule on the X axis: X grows by one per move event from the piece's
                    ' own Left while Y follows the cursor. Example: with the piece at (1, 200)
                    ' and the mouse at (0, 260), the piece goes to (2, 260).
                    formNewPos.X = (triangle20_5.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' When neither edge test matches, the piece follows the cursor on both axes.
                    ' At the top edge this makes a cycle. With the cursor held at (350, 0), the
                    ' Tops go 0 to 1 to 2, and then this branch puts the piece back at (350, 0)
                    ' because a Top of 2 fails the edge test.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Only the top and left edges are tested. Nothing limits X or Y at the right
                    ' or bottom, so a cursor beyond Panel1's far edges places the piece there
                    ' unchanged.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' A cursor left of or above Panel1 gives negative coordinates, and the piece
                    ' is placed there as is. Example: the cursor at (-30, 200) puts the piece at
                    ' Left -30. The next event then takes the left-edge branch and moves it to
                    ' -29, and so on, one pixel per event.
                    triangle20_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Forces the form and its children to redraw immediately after the new
                    ' Location is applied. The two edge branches do not call it and rely on the
                    ' repaint that the Location change itself causes.
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle20_6. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle20_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle20_6.MouseMoveEvent
        triangle20_6.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                ' Top is read from the piece's current Location before anything changes. The
                ' branch therefore depends on where the previous event left the piece, not on
                ' where the cursor is now.
                If triangle20_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle20_6.Top) + 1
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle20_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle20_6.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The cursor position comes from MousePosition at the moment the handler runs,
                    ' not from e. The event's own coordinates play no part in where the piece
                    ' lands.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle20_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle21_1. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle21_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_1.MouseMoveEvent
        triangle21_1.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle21_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is a form-level Point field, not a property, so its X and Y can
                    ' be assigned one at a time. Every branch sets both before Location is
                    ' assigned, so values left behind by another piece's handler never carry over.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle21_1.Top) + 1
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle21_1.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh comes after the Location assignment, so the redraw already shows the
                    ' piece at its new place.
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle21_2. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle21_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_2.MouseMoveEvent
        triangle21_2.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle21_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The cursor's Y is ignored in this branch. With the piece at Top -5 and the
                    ' cursor at Y 300, the piece goes to Y -4, not 300, while its X follows the
                    ' cursor.
                    formNewPos.Y = (triangle21_2.Top) + 1
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle21_2.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle21_3. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle21_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_3.MouseMoveEvent
        triangle21_3.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle21_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle21_3.Top) + 1
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The cursor's X is ignored here. Starting from Left 0, with Top above 1 and
                    ' the cursor at X 500, the first event gives Left 1 and the second gives Left
                    ' 2. Only the third event reaches the branch that follows the cursor.
                    formNewPos.X = (triangle21_3.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle21_4. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle21_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_4.MouseMoveEvent
        triangle21_4.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle21_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle21_4.Top) + 1
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle21_4.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs on every move event that takes this branch, so during a free
                    ' drag the whole form redraws at the rate the move events arrive.
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle21_5. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle21_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_5.MouseMoveEvent
        triangle21_5.BringToFront()

' The button value comes from the TransPicture control's own event arguments, so the test follows
' what that control reports for this move.
If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle21_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle21_5.Top) + 1
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle21_5.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle21_6. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle21_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle21_6.MouseMoveEvent
        triangle21_6.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle21_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle21_6.Top) + 1
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    ' MouseCurrentPos gets the raw cursor point, while formPos gets the point
                    ' actually placed. In the edge branches the two differ on the stepped axis;
                    ' for example, cursor (350, 0) against piece (350, 1).
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle21_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle21_6.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle21_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle22_1. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle22_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_1.MouseMoveEvent
        triangle22_1.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle22_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle22_1.Top) + 1
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step starts from this piece's own Left, not from formPos.X. Since
                    ' formPos is shared by all pieces, a drag of another piece between two events
                    ' does not change this step.
                    formNewPos.X = (triangle22_1.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle22_2. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle22_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_2.MouseMoveEvent
        triangle22_2.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                ' A piece at Top 1 and Left -20 takes this branch, not the left one. Its X simply
                ' follows the cursor, and a negative Left is only stepped once Top has grown past
                ' 1.
                If triangle22_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle22_2.Top) + 1
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle22_2.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle22_3. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle22_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_3.MouseMoveEvent
        ' The piece is raised before its new Location is applied, so it is already above its
        ' siblings when it is drawn in the new place.
        triangle22_3.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle22_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle22_3.Top) + 1
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle22_3.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle22_4. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle22_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_4.MouseMoveEvent
        triangle22_4.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle22_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle22_4.Top) + 1
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle22_4.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' No step limit or smoothing applies here. A cursor jump of 300 pixels between
                    ' two events moves the piece 300 pixels in one event.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle22_5. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle22_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_5.MouseMoveEvent
        triangle22_5.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle22_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle22_5.Top) + 1
                    ' Location is set once with both coordinates, so the piece moves in a single
                    ' step rather than through separate Top and Left changes.
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle22_5.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle22_6. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle22_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle22_6.MouseMoveEvent
        triangle22_6.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle22_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle22_6.Top) + 1
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle22_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle22_6.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle22_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle23_1. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle23_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_1.MouseMoveEvent
        triangle23_1.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle23_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle23_1.Top) + 1
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle23_1.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' MouseNewPos is read once per event and used for both axes, so X and Y always
                    ' come from the same cursor sample.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle23_2. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle23_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_2.MouseMoveEvent
        triangle23_2.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle23_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle23_2.Top) + 1
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step can push the piece away from the cursor. From Left 1 with the
                    ' cursor at (-10, 90), the piece goes to (2, 90). The next event then sends it
                    ' back to (-10, 90) through the free branch if the cursor has not moved.
                    formNewPos.X = (triangle23_2.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle23_3. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle23_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_3.MouseMoveEvent
        triangle23_3.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle23_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle23_3.Top) + 1
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle23_3.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle23_4. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle23_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_4.MouseMoveEvent
        triangle23_4.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle23_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle23_4.Top) + 1
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle23_4.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Refresh()
                End If
            End If
        End If
    End Sub

''' <summary>
''' Same drag rule as triangle20_5, applied to triangle23_5. An edge step
''' continues from its own Top or Left.
''' </summary>
Private Sub triangle23_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle23_5.MouseMoveEvent
        triangle23_5.BringToFront()

If (e.button = 1) Then
            If (_mouseDown) Then
                If triangle23_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = (triangle23_5.Top) + 1
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle23_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = (triangle23_5.Left) + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle23_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Redraws the whole form, not just this piece, once the piece has been placed
                    ' at the cursor.
                    Refresh()
                End If
            End If
        End If
    End Sub
End Class
