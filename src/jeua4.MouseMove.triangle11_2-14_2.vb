' Lets the user drag nineteen triangle pieces, triangle11_2 through triangle14_2, around Panel1
' with the mouse. Each handler follows the same path. It lifts its piece in the z-order, then acts
' only while the left button alone is reported and the form's _mouseDown flag is True. It converts
' the screen cursor position into Panel1 coordinates and writes the result as the piece's
' Location. All handlers share the fields MouseNewPos, formNewPos, formPos and MouseCurrentPos, so
' after any move they hold the values of whichever piece moved last. A piece whose Top or Left is
' 1 or less is pushed inward by one pixel per event on that axis instead of following the cursor
' there, and only the free branch calls Me.Refresh.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

#Region "Variables globales déclaration"

#End Region

#Region "triangle11_2_MouseMoveEvent"
    ''' <summary>
    ''' Runs on every move over triangle11_2, whether a button is held or not. The piece's top-left
    ''' corner is put exactly on the cursor point, so the spot where the user grabbed the piece is
    ''' not kept. Example: a cursor at (120, 80) in Panel1 gives a Location of (120, 80).
    ''' </summary>
    Private Sub triangle11_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_2.MouseMoveEvent
        ' BringToFront runs before the button test, so just hovering over the piece lifts it above
        ' any pieces it overlaps.
        triangle11_2.BringToFront()
        ' The ActiveX Button value is a bit mask in which 1 is the left button alone. Holding left
        ' and right together gives 3, so the piece does not move.
        If e.button = 1 Then
            ' A held left button is not enough: the form-level _mouseDown flag must also be True.
            ' This handler only reads that flag and never changes it.
            If _mouseDown = True Then
                ' Within one pixel of Panel1's top, the vertical position stops following the
                ' cursor. Example: a piece Top of 1 or less takes this
                ' branch.
                If triangle11_2.Top <= 1 Then
                    ' MousePosition is read again on each event and converted to Panel1's coordinates.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y grows by 1 for each move event from the piece's own Top instead of jumping
                    ' to the cursor. Example: a Top of 0 becomes 1, then 2.
                    formNewPos.Y = triangle11_2.Top + 1
                    ' Both coordinates of the shared formNewPos are written before this
                    ' assignment, so values left in it by another piece's handler never reach this
                    ' Location.
                    triangle11_2.Location = formNewPos
                    ' formPos and MouseCurrentPos are only written in this handler. They keep the
                    ' last placed location and the last cursor point for any code that reads these
                    ' form fields.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' This mirrors the top rule on the left edge. X grows by 1 for each event from
                    ' the piece's own Left, while Y follows the cursor.
                    formNewPos.X = triangle11_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This is the only branch that forces a full synchronous repaint of the form.
                    ' The two edge branches move the piece without calling it.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle11_3_MouseMoveEvent"
    ''' <summary>
    ''' Applies the same drag rule to triangle11_3. The Top test runs first, so a piece in the
    ''' corner with Top 0 and Left 0 takes the top branch: its X follows the cursor and only Y is
    ''' pushed inward.
    ''' </summary>
    Private Sub triangle11_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_3.MouseMoveEvent
        triangle11_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example starting from Top 0: the next two events give Top 1 and then Top 2.
                    ' From the third event on, Top 2 fails the <= 1 test and the piece follows the
                    ' cursor again.
                    formNewPos.Y = triangle11_3.Top + 1
                    triangle11_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle11_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The repaint follows the Location change, so the form is redrawn with the
                    ' piece already in its new place.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle11_4_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle11_4 under the same conditions. MousePosition is the static screen cursor
    ''' position read when the handler runs, not the coordinates carried in e.
    ''' </summary>
    Private Sub triangle11_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_4.MouseMoveEvent
        triangle11_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_4.Top <= 1 Then
                    ' PointToClient turns the screen point into Panel1's client coordinates.
                    ' Example: with Panel1's client origin at screen (300, 200), a cursor at (420,
                    ' 280) becomes (120, 80).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle11_4.Top + 1
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example starting from Left -5: each event adds 1, giving -4, -3 and so on.
                    ' The seventh event reaches Left 2, and the next event takes the free branch.
                    formNewPos.X = triangle11_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Each event in the free branch repaints the whole form, so fast dragging
                    ' causes one full redraw per mouse-move event.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle11_5_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle11_5 with the same three-way choice: the top edge first, then the left edge,
    ''' then free movement. Only the branch taken decides which axes follow the cursor.
    ''' </summary>
    Private Sub triangle11_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_5.MouseMoveEvent
        ' Because this runs on every move event, the piece most recently under the cursor ends up
        ' on top when two pieces overlap.
        triangle11_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle11_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y is built from the piece's current Top, not from the cursor. However far
                    ' the cursor moves down, the piece gains exactly one pixel per event while Top
                    ' is 1 or less.
                    formNewPos.Y = triangle11_5.Top + 1
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle11_5.Left + 1
                    ' In the left-edge branch Y still follows the cursor freely. If the cursor is
                    ' at Y 0, Top becomes 0 and the next event switches to the top-edge branch.
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle11_6_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle11_6. If _mouseDown is False, the only effect of the event is the z-order
    ''' change, so the piece stays where it is.
    ''' </summary>
    Private Sub triangle11_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_6.MouseMoveEvent
        triangle11_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' The test uses <= rather than =, so a piece that has been placed at a negative
                ' Top is also caught and pushed back inward one pixel at a time.
                If triangle11_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: with Top 1 and the cursor at (200, 150) in Panel1, the new location
                    ' is (200, 2). The next event finds Top 2 and follows the cursor fully.
                    formNewPos.Y = triangle11_6.Top + 1
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle11_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle11_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' Assigning Location sets X and Y together in one call, so the piece never
                    ' stops at a half-updated position between the two axes.
                    triangle11_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle12_1_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle12_1 in the same way, sharing every position field with the other handlers.
    ''' Two pieces cannot both be dragged at once through these fields without the second
    ''' overwriting the first's values.
    ''' </summary>
    Private Sub triangle12_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_1.MouseMoveEvent
        triangle12_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Only Top and Left are tested here. The right and bottom edges of Panel1 have no
                ' similar rule, so those sides impose no limit during a drag.
                If triangle12_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_1.Top + 1
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example starting from Left 0: the events give Left 1 and then Left 2. After
                    ' that the free branch places X at the cursor again, which may jump the piece
                    ' by a large amount.
                    formNewPos.X = triangle12_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle12_2_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle12_2. The free branch puts the piece's corner directly at the cursor, so the
    ''' first move after grabbing the piece near its middle makes it jump so that its corner sits at
    ''' the cursor.
    ''' </summary>
    Private Sub triangle12_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_2.MouseMoveEvent
        triangle12_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Pushing inward by one pixel, instead of snapping to a fixed value, means a
                    ' piece far outside the edge takes many events to come back.
                    formNewPos.Y = triangle12_2.Top + 1
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The refresh is issued after formPos and MouseCurrentPos are updated, so
                    ' anything drawn during the repaint that reads them sees the new values.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle12_3_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle12_3 under the same left-button and _mouseDown conditions, with the same edge
    ''' rules.
    ''' </summary>
    Private Sub triangle12_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_3.MouseMoveEvent
        triangle12_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' In the top-edge branch X comes straight from the cursor, so the piece can
                    ' still slide sideways along the top edge while it is being pushed down.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_3.Top + 1
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    ' Example: with Left 1, Top 40 and the cursor at (5, 90), the new location is
                    ' (2, 90). Y jumps to the cursor while X moves by only one pixel.
                    triangle12_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle12_4_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle12_4. Each step is independent, with no memory of earlier events apart from
    ''' the piece's own Top and Left and the shared fields it overwrites.
    ''' </summary>
    Private Sub triangle12_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_4.MouseMoveEvent
        triangle12_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' Top and Left are read before anything is assigned, so the branch is chosen from
                ' where the piece was before this event, not where the cursor is now.
                If triangle12_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_4.Top + 1
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' The edge branches lack this call, so while a piece is being pushed inward
                    ' the rest of the form is not redrawn by this handler.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle12_5_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle12_5. MouseNewPos is assigned first in every branch, so all three branches
    ''' work from the same freshly converted cursor point.
    ''' </summary>
    Private Sub triangle12_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_5.MouseMoveEvent
        triangle12_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle12_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: with Top 0 and the cursor at (75, 300), the location becomes (75,
                    ' 1). The cursor's Y of 300 is ignored until Top rises above 1.
                    formNewPos.Y = triangle12_5.Top + 1
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle12_6_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle12_6 following the same order: z-order change, button test, flag test, then
    ''' one of the three placement branches.
    ''' </summary>
    Private Sub triangle12_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle12_6.MouseMoveEvent
        triangle12_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece at Top 1 and Left 1 matches both tests, and the top branch handles it
                ' because it is checked first. Its Left can then drop to 1 or below without being
                ' pushed back during that event.
                If triangle12_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle12_6.Top + 1
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle12_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle12_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle12_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Me.Refresh repaints this form and its child controls. It runs after the new
                    ' Location is set, so the repaint shows the piece in its new place.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle13_1_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle13_1. The e.button check tests for equality with 1, not a bit test, so any
    ''' extra button held together with the left one stops the move.
    ''' </summary>
    Private Sub triangle13_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_1.MouseMoveEvent
        triangle13_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: with Top -2, three events give -1, 0 and 1, and the fourth gives 2.
                    ' Only then does the piece follow the cursor vertically.
                    formNewPos.Y = triangle13_1.Top + 1
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle13_2_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle13_2. The same shared fields are written in the same order as in every other
    ''' handler, so code reading formPos sees the location of the piece moved last.
    ''' </summary>
    Private Sub triangle13_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_2.MouseMoveEvent
        triangle13_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_2.Top + 1
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X grows by exactly one pixel per event from the piece's own Left. How far
                    ' the cursor moves to the right does not change the step size.
                    formNewPos.X = triangle13_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle13_3_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle13_3. While the left button is held and _mouseDown is True, every move event
    ''' over the piece moves it once.
    ''' </summary>
    Private Sub triangle13_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_3.MouseMoveEvent
        triangle13_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                ' A piece dropped with its top-left corner on the cursor at Y 0 or 1 lands in this
                ' branch on the next event.
                If triangle13_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_3.Top + 1
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' This repaint is the only one in the handler and happens only when the piece
                    ' is clear of both the top and left edges.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region

#Region "triangle13_4_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle13_4 with the same rules. A change to the edge threshold of 1 would need the
    ''' same edit in all nineteen handlers to keep the pieces behaving the same.
    ''' </summary>
    Private Sub triangle13_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_4.MouseMoveEvent
        triangle13_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_4.Top + 1
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The left rule uses the same threshold of 1 as the top rule, so both edges
                    ' start pushing the piece back at the same distance.
                    formNewPos.X = triangle13_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle13_5_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle13_5. The Top test comes before the Left test, which gives the top edge
    ''' priority in the corner.
    ''' </summary>
    Private Sub triangle13_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_5.MouseMoveEvent
        triangle13_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: with Top 1 and Left 0, the new location is (cursor X, 2). Left is
                    ' not pushed inward during this event even though it is 0.
                    formNewPos.Y = triangle13_5.Top + 1
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle13_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle13_6_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle13_6. It reads MousePosition at the time the handler runs, so a late event
    ''' still places the piece at the cursor's current spot rather than where the move happened.
    ''' </summary>
    Private Sub triangle13_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle13_6.MouseMoveEvent
        triangle13_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle13_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle13_6.Top + 1
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle13_6.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' After this step Left is at least 2 whenever it started at exactly 1. A piece
                    ' that started at 0 or below needs more events.
                    formNewPos.X = triangle13_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle13_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle14_1_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle14_1 with the same edge and button rules as the other pieces.
    ''' </summary>
    Private Sub triangle14_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_1.MouseMoveEvent
        triangle14_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle14_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Because Y is built from Top plus 1, a piece at Top 0 needs two events before
                    ' the free branch takes over.
                    formNewPos.Y = triangle14_1.Top + 1
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_1.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle14_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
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
#End Region

#Region "triangle14_2_MouseMoveEvent"
    ''' <summary>
    ''' Drags triangle14_2, the last piece handled here. It shares the same fields and conditions as
    ''' the other eighteen handlers.
    ''' </summary>
    Private Sub triangle14_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle14_2.MouseMoveEvent
        triangle14_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown = True Then
                If triangle14_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle14_2.Top + 1
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle14_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Example: with Left 1 and the cursor at (0, 60), the new location is (2, 60).
                    ' On the next event the cursor's X of 0 is used directly, which can put Left
                    ' back at 0.
                    formNewPos.X = triangle14_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle14_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' As in every handler, the repaint runs only after a free move has been
                    ' recorded in the shared fields.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
#End Region
End Class
