' Lets the user drag nineteen triangle pieces around Panel1, with one MouseMoveEvent handler per
' piece and the same body in each. Every move event first raises its piece to the front. The piece
' is repositioned only when e.button is 1 and the form's shared _mouseDown flag is True. The
' cursor's screen position is converted to Panel1 client coordinates and normally becomes the
' piece's new top-left corner. A piece already at Top 1 or less, or at Left 1 or less, is instead
' stepped one pixel inward on that axis per event while the other axis follows the cursor. All
' handlers reuse the form fields formNewPos, MouseNewPos, formPos and MouseCurrentPos, so after
' any drag step those fields describe whichever piece moved last.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports AxTransPicture

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles triangle42_6. Of the event arguments only e.button is read; the position comes from
    ''' Control.MousePosition rather than from coordinates carried by the event.
    ''' </summary>
    Private Sub triangle42_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle42_6.MouseMoveEvent
        ' The raise comes before both checks, so passing the cursor over the piece with no button
        ' held still lifts it above its siblings. Among overlapping pieces, the one that last got
        ' a move event is drawn on top.
        triangle42_6.BringToFront()
        ' Both gates must pass: the button value must be exactly 1 and _mouseDown must be True.
        ' With any other button value, or with the flag False, the handler ends after the raise.
        If e.button = 1 Then
            If _mouseDown Then

                ' The top check comes before the left check. A piece near both edges only gets the
                ' vertical nudge while its X follows the cursor. The margin is one pixel:
                ' a piece at Top 1 takes this branch and one at 2 does not.
                If triangle42_6.Top <= 1 Then 'top

                    ' MousePosition is in screen coordinates. PointToClient turns it into Panel1's
                    ' client coordinates, the space every Location in this file is built from.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' This step is relative, not absolute. If the piece is at (200, 0) and the
                    ' cursor is at (310, 0), the piece goes to (310, 1). Each further event adds
                    ' one more pixel, so the nudge speed depends on how often move events arrive.
                    formNewPos.Y = triangle42_6.Top + 1
                    triangle42_6.Location = formNewPos
                    ' formPos gets the piece's new location and MouseCurrentPos gets the cursor
                    ' point. In the edge branches these two differ, because one axis of the piece
                    ' is stepped rather than copied from the cursor.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle42_6.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' With the piece at (1, 80) and the cursor at (0, 220), the piece lands at
                    ' (2, 220).
                    formNewPos.X = triangle42_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                Else

                    ' Here both axes come from the cursor, so the grab offset is not kept and the
                    ' piece's top-left corner jumps to the cursor. A piece at (100, 100) grabbed
                    ' at (130, 140) and dragged one pixel right goes to (131, 140), not to (101,
                    ' 100).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle42_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    ' Refresh forces an immediate repaint of the form and its child controls on
                    ' each free move event. The two edge branches above do not call it.
                    Refresh()

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The body repeats the triangle42_6 handler with triangle43_1 in its place. A change to the
    ''' drag rules has to be copied into every handler here to keep all pieces moving alike.
    ''' </summary>
    Private Sub triangle43_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle43_1.MouseMoveEvent
        triangle43_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' The test also catches negative Top values. A piece at Top -3 goes to -2, -1, 0,
                ' 1 and 2 over five events. On the sixth event, with Top now 2, it falls through
                ' to the left test or the free branch.
                If triangle43_1.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Adds to the piece's own Top.
                    formNewPos.Y = triangle43_1.Top + 1
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle43_1.Left <= 1 Then 'left

                    ' MouseNewPos is read even though only its Y is used for the piece, so
                    ' MouseCurrentPos below still holds the real cursor point.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_1.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()

                End If
            End If
        End If

    End Sub
    Private Sub triangle43_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle43_2.MouseMoveEvent
        triangle43_2.BringToFront()
        If e.button = 1 Then
            ' _mouseDown is one flag for the whole form, not one per piece. No handler in this
            ' file changes it, so whatever sets it also governs every other piece here.
            If _mouseDown Then

                If triangle43_2.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_2.Top + 1
                    triangle43_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle43_2.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Like the top branch, this climbs out of negative values one pixel at a time.
                    ' From Left -5 the piece needs seven events to reach Left 2, and the eighth
                    ' event takes the free branch if Top is 2 or more.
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

                    ' This runs on every free move event, so the whole form is repainted as often
                    ' as move events arrive.
                    Refresh()

                End If
            End If
        End If

    End Sub
    Private Sub triangle43_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle43_3.MouseMoveEvent
        triangle43_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle43_3.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The +1 reads triangle43_3.Top before Location is reassigned on the next
                    ' line, so the step is measured from where the piece was when the event began.
                    formNewPos.Y = triangle43_3.Top + 1
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle43_3.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                Else

                    ' The free branch does not clamp. With the cursor 20 pixels above Panel1,
                    ' MouseNewPos.Y is -20 and the piece goes to Top -20. Only the next event sees
                    ' Top <= 1 and starts stepping it down.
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
    Private Sub triangle43_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle43_4.MouseMoveEvent
        triangle43_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Trace of a corner case: a piece at (10, 0) with the cursor at (-15, -5) goes to
                ' (-15, 1), since X still follows the cursor here. The next event, at Top 1, gives
                ' (-15, 2) if the cursor stays put. The event after that, at Top 2, reaches the
                ' left branch and gives (-14, -5).
                If triangle43_4.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_4.Top + 1
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle43_4.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = triangle43_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                Else

                    ' A piece at Top 2 or more and Left 2 or more always takes this branch,
                    ' wherever the cursor is.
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
    ''' Handles triangle43_5 with the same body. What it writes to formPos and MouseCurrentPos
    ''' replaces whatever the previous piece left there.
    ''' </summary>
    Private Sub triangle43_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle43_5.MouseMoveEvent
        triangle43_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' With the piece at (40, 1) and the cursor at (90, 30), this branch places it at
                ' (90, 2). The next event finds Top 2 and Left 90 and moves the piece freely to
                ' the cursor.
                If triangle43_5.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_5.Top + 1
                    triangle43_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle43_5.Left <= 1 Then 'left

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
    Private Sub triangle43_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle43_6.MouseMoveEvent
        triangle43_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle43_6.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle43_6.Top + 1
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle43_6.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X reads triangle43_6.Left, not the cursor. However far the cursor is moved
                    ' left, the piece gains exactly one pixel per event while its Y tracks the
                    ' cursor.
                    formNewPos.X = triangle43_6.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle43_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                Else

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' formNewPos is shared by all nineteen handlers. Every branch writes both X
                    ' and Y before the Location assignment, so no coordinate from an earlier
                    ' piece's move carries over.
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
    ''' Handler for triangle44_1 with the same body as the others; only the control it reads and
    ''' moves differs.
    ''' </summary>
    Private Sub triangle44_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle44_1.MouseMoveEvent
        triangle44_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' The edge tests use the piece's position from before this event, not the
                ' cursor's. A cursor at Y 0 over a piece at Top 50 still takes the free branch and
                ' places the piece at Top 0.
                If triangle44_1.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_1.Top + 1
                    triangle44_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle44_1.Left <= 1 Then 'left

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
                    ' In the free branch MouseCurrentPos gets the same point as the new Location,
                    ' so after a free step formPos and MouseCurrentPos hold equal values.
                    MouseCurrentPos = MouseNewPos

                    Refresh()

                End If
            End If
        End If

    End Sub
    Private Sub triangle44_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle44_2.MouseMoveEvent
        triangle44_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Only one branch runs per event, so a piece gets at most a one-pixel nudge on one
                ' axis per event, never on both axes.
                If triangle44_2.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_2.Top + 1
                    triangle44_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle44_2.Left <= 1 Then 'left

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

                    ' Refresh here is the form's own method, so the whole form and its children
                    ' repaint, not just triangle44_2 or Panel1.
                    Refresh()

                End If
            End If
        End If

    End Sub
    Private Sub triangle44_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle44_3.MouseMoveEvent
        triangle44_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Take a piece at (0, 300) with the cursor at (5, 310). Top 300 fails this test
                ' and Left 0 passes the next one, so the piece goes to (1, 310).
                If triangle44_3.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_3.Top + 1
                    triangle44_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle44_3.Left <= 1 Then 'left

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
    Private Sub triangle44_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle44_4.MouseMoveEvent
        ' Because the raise also runs while dragging, the dragged piece stays above the other
        ' pieces it passes over.
        triangle44_4.BringToFront()
        ' Any e.button value other than 1 leaves the piece where it is, even when _mouseDown is
        ' True.
        If e.button = 1 Then
            If _mouseDown Then

                If triangle44_4.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_4.Top + 1
                    triangle44_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle44_4.Left <= 1 Then 'left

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
    Private Sub triangle44_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle44_5.MouseMoveEvent
        triangle44_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle44_5.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_5.Top + 1
                    triangle44_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle44_5.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' From Left 1, one event moves the piece to Left 2. After that, as long as Top
                    ' is 2 or more, the cursor sets both coordinates again.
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
    Private Sub triangle44_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle44_6.MouseMoveEvent
        triangle44_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' A piece that is at both edges, such as (0, 0), takes only this branch. Its Left
                ' is then overwritten by the cursor's X, so the left step never runs for it while
                ' Top stays at 1 or less.
                If triangle44_6.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle44_6.Top + 1
                    triangle44_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle44_6.Left <= 1 Then 'left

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
    ''' Handles triangle45_1. Like every handler here it writes only its own piece's Location, so
    ''' dragging one piece never moves another.
    ''' </summary>
    Private Sub triangle45_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle45_1.MouseMoveEvent
        triangle45_1.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle45_1.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The step adds 1 only while Top is at most 1, so this branch can push a piece
                    ' to Top 2 at most, never further down.
                    formNewPos.Y = triangle45_1.Top + 1
                    triangle45_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle45_1.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Likewise, this branch can push a piece to Left 2 at most, never further
                    ' right.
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
    Private Sub triangle45_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle45_2.MouseMoveEvent
        triangle45_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Only the piece's Top and Left are tested; its Width and Height play no part in
                ' choosing a branch.
                If triangle45_2.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_2.Top + 1
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle45_2.Left <= 1 Then 'left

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
                    ' Location is set in one assignment, so X and Y change together and the piece
                    ' makes one move rather than two.
                    triangle45_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos

                    Refresh()

                End If
            End If
        End If

    End Sub
    Private Sub triangle45_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle45_3.MouseMoveEvent
        triangle45_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                If triangle45_3.Top <= 1 Then 'top

                    ' MousePosition is read when the handler runs, so the result reflects where
                    ' the cursor is at that moment.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_3.Top + 1
                    triangle45_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle45_3.Left <= 1 Then 'left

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
    Private Sub triangle45_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle45_4.MouseMoveEvent
        triangle45_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' A piece at (2, -1) with the cursor held at (60, 40) goes to (60, 0), then (60,
                ' 1), then (60, 2) over three events. The fourth event finds Top 2 and Left 60 and
                ' moves it to (60, 40).
                If triangle45_4.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_4.Top + 1
                    triangle45_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle45_4.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The cursor's X has no effect on where the piece lands here. It is only kept
                    ' in MouseCurrentPos.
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
    Private Sub triangle45_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle45_5.MouseMoveEvent
        triangle45_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' Top is measured in the piece's container, so the one-pixel margin is counted
                ' from that container's top edge.
                If triangle45_5.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_5.Top + 1
                    triangle45_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle45_5.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Each event adds exactly 1 to Left here, whatever the distance between the
                    ' piece and the cursor.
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
    ''' The last of the nineteen handlers, for triangle45_6, with the same body.
    ''' </summary>
    Private Sub triangle45_6_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) _
        Handles triangle45_6.MouseMoveEvent
        triangle45_6.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then

                ' If the cursor stays above Panel1 during the drag, the piece alternates between
                ' this branch and the free branch. The free branch puts it back at the cursor's
                ' negative Y, and the next event steps it one pixel down again.
                If triangle45_6.Top <= 1 Then 'top

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle45_6.Top + 1
                    triangle45_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos


                ElseIf triangle45_6.Left <= 1 Then 'left

                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' The step reads the piece's current Left, so repeated events keep adding to
                    ' it rather than restarting from any stored position.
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

                    ' This file never clears formPos, MouseCurrentPos or _mouseDown, so they keep
                    ' their last values between events.
                    Refresh()

                End If
            End If
        End If

    End Sub
End Class
