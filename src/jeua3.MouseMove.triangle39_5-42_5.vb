' Moves pieces around Panel1 while they are dragged: every piece has its own MouseMoveEvent
' handler, and all of them follow the same clamping and placement steps on their own control. A
' handler first raises its piece to the front. Then, only when the event's button value is 1 and
' the shared _mouseDown flag is set, it reads the cursor in Panel1 client coordinates. A Top of at
' most 1 nudges the piece one pixel down while X follows the cursor; failing that, a Left of at
' most 1 nudges it one pixel right while Y follows; otherwise its Location becomes the cursor
' point.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse move reported by triangle39_5 and repositions that control. The handlers
    ''' after it repeat these steps for their own pieces, so a change to the edge rules has to be
    ''' made in every one of them.
    ''' </summary>
    Private Sub triangle39_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_5.MouseMoveEvent
        ' Raising happens before the button and flag checks, so the cursor merely passing over the
        ' piece with no drag under way still puts it above overlapping controls.
        triangle39_5.BringToFront()
        Dim loc As Point
        ' Only a button value of exactly 1 goes on; any other value leaves the piece in place,
        ' although it has already been raised.
        If e.button = 1 Then
            ' _mouseDown is shared by every handler and nothing here sets or clears it, so a drag
            ' moves the piece only while other code holds it true.
            If _mouseDown Then
                ' The top band is checked before the left band, so a piece that meets both tests
                ' only takes this branch. It follows the cursor horizontally and creeps down.
                ' Example: the limit is 1, so Top = 1 enters this branch and
                ' Top = 2 does not.
                If triangle39_5.Top <= 1 Then
                    ' MousePosition is in screen coordinates, and PointToClient converts it to
                    ' Panel1's client area, so a cursor at Panel1's top-left corner reads as (0,
                    ' 0).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' In this band X still tracks the cursor, so the piece slides sideways along
                    ' the top even when its Left is also at most 1, because the left test below is
                    ' not reached.
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the cursor and becomes one more than the piece's own
                    ' Top. Example: a Top of 0 places the piece at 1. Each
                    ' further move event in this band adds another pixel.
                    formNewPos.Y = triangle39_5.Top + 1
                    ' Assigning the whole Point moves Left and Top in one step, and the band tests
                    ' on the next event read the values set here.
                    triangle39_5.Location = formNewPos
                    ' Point is a value type, so formPos keeps its own copy even after formNewPos
                    ' is overwritten by the next handler that runs.
                    formPos = formNewPos
                    ' MouseCurrentPos stores the cursor point, not the piece position; in this
                    ' band their Y values differ.
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This is reached only outside the top band. The piece follows the cursor
                    ' vertically and creeps right. Example: the limit is 1, so
                    ' Left = 1 enters this branch and Left = 2 does not.
                    If triangle39_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X ignores the cursor and becomes one more than the piece's own
                        ' Left. Example: a Left of 0 becomes 1, and each move
                        ' event in this band adds one more.
                        formNewPos.X = triangle39_5.Left + 1
                        ' Y is taken straight from the cursor, so a piece held against the left
                        ' edge still slides up and down freely.
                        formNewPos.Y = MouseNewPos.Y
                        triangle39_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' In the free-move branch both coordinates come from the cursor, so the
                        ' piece's location equals the cursor position in Panel1 read on the line
                        ' above.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle39_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the form and its child controls at once. Only this
                        ' free-move branch calls it; the two edge branches leave repainting to the
                        ' normal handling of the Location change.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag logic to triangle39_6, reading and moving only that control and
    ''' writing the same shared position fields as the other handlers.
    ''' </summary>
    Private Sub triangle39_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle39_6.MouseMoveEvent
        ' BringToFront reorders controls within the piece's parent, so among its siblings the
        ' piece whose event fired last is drawn on top.
        triangle39_6.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                ' The top edge wins over the left edge here as well, and the Y step builds on the
                ' piece's own Top.
                If triangle39_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Worked trace of the nudge: with Top at -3, successive events set it to -2,
                    ' -1, 0, 1 and 2. On the sixth event Top = 2 fails the test, so the left test
                    ' or the free move takes over.
                    formNewPos.Y = triangle39_6.Top + 1
                    triangle39_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Reached only when Top is 2 or more, so a piece in the top-left corner is
                    ' first pushed down and is only pushed right once it has left the top band.
                    If triangle39_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle39_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle39_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Example: with the cursor at (150, 80) in Panel1, the piece's Location
                        ' becomes (150, 80).
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle39_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same drag logic to triangle40_1, except that its free-move branch also refreshes
    ''' before moving the piece.
    ''' </summary>
    Private Sub triangle40_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_1.MouseMoveEvent
        triangle40_1.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                ' Trace of both tests together: with Top = 1 and Left = 0, the top branch wins, so
                ' Y becomes 2 and X jumps to the cursor. On the next event Top is 2, so the left
                ' test reads the X the cursor just set.
                If triangle40_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_1.Top + 1
                    triangle40_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle40_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle40_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' This first Refresh repaints the form with the piece still at its old
                        ' Location. The one after the assignment repaints it at the new one, so
                        ' each free move here costs two immediate repaints.
                        Refresh()
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle40_2, with the same drag steps and shared fields.
    ''' </summary>
    Private Sub triangle40_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_2.MouseMoveEvent
        triangle40_2.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle40_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Suppose successive events arrive with the cursor's panel Y at 0 and Left
                    ' above 1. The free branch sets Top to 0, the next event nudges it to 1, the
                    ' next to 2, and the one after that returns to the free branch and sets 0
                    ' again.
                    formNewPos.Y = triangle40_2.Top + 1
                    triangle40_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle40_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Left trace: starting from -10, the piece needs twelve events to climb to
                        ' 2. The thirteenth event uses the free-move branch, provided Top is still
                        ' above 1.
                        formNewPos.X = triangle40_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle40_3, following the same steps as the others.
    ''' </summary>
    Private Sub triangle40_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_3.MouseMoveEvent
        triangle40_3.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                ' The test reads the position left by the previous event, not the cursor. A cursor
                ' dragged above Panel1 first gives the piece a negative Top through the free
                ' branch, and only the following event nudges it.
                If triangle40_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The one-pixel step depends on this piece's own Top.
                    formNewPos.Y = triangle40_3.Top + 1
                    triangle40_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle40_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X ignores the cursor here, so sideways mouse motion has no effect on
                        ' this piece until its Left passes 1.
                        formNewPos.X = triangle40_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle40_4, following the same steps as the others.
    ''' </summary>
    Private Sub triangle40_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_4.MouseMoveEvent
        triangle40_4.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                ' A piece can leave this band only one pixel per event, however fast the cursor
                ' moves downward, because Y never reads the cursor here.
                If triangle40_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_4.Top + 1
                    triangle40_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle40_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle40_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' Location takes both coordinates at once. A jump from (300, 40) to (20,
                        ' 200) therefore happens in a single move with no intermediate positions.
                        triangle40_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle40_5, following the same steps as the others.
    ''' </summary>
    Private Sub triangle40_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_5.MouseMoveEvent
        triangle40_5.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle40_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_5.Top + 1
                    triangle40_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle40_5.Left <= 1 Then
                        ' The full cursor point is read here too, although only its Y is used for
                        ' the piece; the whole point still goes into MouseCurrentPos.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle40_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh comes after the shared fields are updated, so any painting that
                        ' reads formPos or MouseCurrentPos during it sees this event's values.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle40_6, following the same steps as the others.
    ''' </summary>
    Private Sub triangle40_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle40_6.MouseMoveEvent
        triangle40_6.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                ' Only Top and Left are tested. A piece following the cursor past the right or
                ' bottom of Panel1 is placed there unchanged.
                If triangle40_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle40_6.Top + 1
                    triangle40_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle40_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle40_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' A cursor to the left of Panel1 gives a negative X, which is applied as
                        ' is; the left band then moves the piece back one pixel per later event.
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle40_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle41_1, following the same steps as the others.
    ''' </summary>
    Private Sub triangle41_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_1.MouseMoveEvent
        triangle41_1.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Example: a Top of 1 becomes 2 while X jumps to wherever the cursor is, say
                    ' 90, giving Location (90, 2).
                    formNewPos.Y = triangle41_1.Top + 1
                    triangle41_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle41_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle41_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        ' The piece moves even if the cursor's Y is above Panel1. A negative Y
                        ' placed here sends the next event into the top band.
                        triangle41_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle41_2, following the same steps as the others.
    ''' </summary>
    Private Sub triangle41_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_2.MouseMoveEvent
        triangle41_2.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_2.Top + 1
                    ' formNewPos is not reset between events, but every branch assigns both of its
                    ' coordinates before use, so no value carries over from another piece's
                    ' handler.
                    triangle41_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle41_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle41_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle41_3, following the same steps as the others.
    ''' </summary>
    Private Sub triangle41_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_3.MouseMoveEvent
        triangle41_3.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_3.Top + 1
                    triangle41_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle41_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle41_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' If this free placement puts Top at 1 or less, the next event takes the
                        ' top branch and adds one to that Top, even if the cursor has moved back
                        ' down.
                        triangle41_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle41_4, following the same steps as the others.
    ''' </summary>
    Private Sub triangle41_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_4.MouseMoveEvent
        triangle41_4.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                ' Example: a piece at (0, 0) goes to (cursor X, 1), then to (cursor X, 2), and
                ' only then is its Left tested.
                If triangle41_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_4.Top + 1
                    triangle41_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle41_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle41_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle41_5, following the same steps as the others.
    ''' </summary>
    Private Sub triangle41_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_5.MouseMoveEvent
        triangle41_5.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_5.Top + 1
                    triangle41_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle41_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: Left = 1 with the cursor at (60, 140) gives Location (2, 140).
                        ' The next event sees Left = 2 and places the piece at the cursor point.
                        formNewPos.X = triangle41_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle41_6, following the same steps as the others.
    ''' </summary>
    Private Sub triangle41_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle41_6.MouseMoveEvent
        ' Each handler raises only its own piece, so with several pieces stacked, the one whose
        ' move event fired last ends up above the rest.
        triangle41_6.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle41_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle41_6.Top + 1
                    triangle41_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle41_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle41_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle41_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle42_1, following the same steps as the others.
    ''' </summary>
    Private Sub triangle42_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_1.MouseMoveEvent
        triangle42_1.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X is copied from the cursor even when it is negative, so a piece in the top
                    ' band can be dragged past Panel1's left side. The left band applies only once
                    ' Top exceeds 1.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_1.Top + 1
                    triangle42_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle42_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle42_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle42_2, following the same steps as the others.
    ''' </summary>
    Private Sub triangle42_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_2.MouseMoveEvent
        triangle42_2.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle42_2.Top + 1
                    triangle42_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle42_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' Example: a Left of -1 becomes 0 here, then 1, then 2 on the following
                        ' events, after which the free branch takes over.
                        formNewPos.X = triangle42_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle42_3, following the same steps as the others.
    ''' </summary>
    Private Sub triangle42_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_3.MouseMoveEvent
        triangle42_3.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' With a piece at Top 0 and the cursor far below, two events move it to 1 and
                    ' then 2, and the third event lets it jump to the cursor.
                    formNewPos.Y = triangle42_3.Top + 1
                    triangle42_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle42_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle42_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle42_4, following the same steps as the others.
    ''' </summary>
    Private Sub triangle42_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_4.MouseMoveEvent
        triangle42_4.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' The old Top is read before the new Location is assigned, so each event in
                    ' this band adds exactly one pixel, regardless of how far the cursor moved.
                    formNewPos.Y = triangle42_4.Top + 1
                    triangle42_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle42_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle42_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for triangle42_5, following the same steps as the others.
    ''' </summary>
    Private Sub triangle42_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle42_5.MouseMoveEvent
        triangle42_5.BringToFront()
        Dim loc As Point
        If e.button = 1 Then
            If _mouseDown Then
                If triangle42_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' As in every handler, the nudge reads this piece's own Top, so pieces in the
                    ' band are moved independently of one another.
                    formNewPos.Y = triangle42_5.Top + 1
                    triangle42_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The left-edge branch is reached only when the top test has failed. X grows
                    ' by one per event from the piece's own Left, while Y follows the cursor.
                    If triangle42_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle42_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle42_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' As in the other handlers, the edge branches above return without a
                        ' Refresh, so only a free move ends with an immediate repaint.
                        Refresh()
                    End If
                End If
            End If
        End If
    End Sub

End Class
