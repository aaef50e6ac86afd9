Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

#Region "Mouvement des triangles"
    ''' <summary>
    ''' Runs on every pointer move over triangle8_1. Three cases are tried in order: top edge, then
    ''' left edge, then a free move that follows the pointer. Only the free move repaints the form.
    ''' </summary>
    Private Sub triangle8_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_1.MouseMoveEvent
        ' This runs before the button test, so simply hovering over a piece raises it above the
        ' others.
        triangle8_1.BringToFront()
        ' Only a value of exactly 1 moves the piece. Any other value leaves it where it is, apart
        ' from the raise above.
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                ' The top test is checked first. When it holds, the left test is skipped even if
                ' the piece is also at the left edge, and X keeps following the pointer.
                If triangle8_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y ignores the pointer here and steps 1 pixel down from the piece's own Top
                    ' on each move event. For example, 0 becomes 1.
                    formNewPos.Y = triangle8_1.Top + 1
                    ' Point is a structure, so Location receives a copy. Later changes to
                    ' formNewPos do not move this piece.
                    Me.triangle8_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This test is reached only when the top test failed.
                    If triangle8_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X steps 1 pixel right from the piece's own Left on each move event, for
                        ' example 1 becomes 2. Y follows the pointer.
                        formNewPos.X = triangle8_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' MousePosition, converted to Panel1's coordinates, becomes the Location as it
                        ' is, with no grab offset. The piece's top-left corner goes to that point,
                        ' not the spot that was grabbed.
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Refresh repaints the form and all its child controls synchronously on
                        ' every free move event, so its cost grows with the number of pieces. The
                        ' two edge branches do not call it.
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as triangle8_1: raise on any move, then move only when the button is 1 and
    ''' _mouseDown is True. Top edge is checked before left edge, and only a free move refreshes.
    ''' </summary>
    Private Sub triangle8_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_2.MouseMoveEvent
        triangle8_2.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle8_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Steps down 1 from this piece's own Top.
                    formNewPos.Y = triangle8_2.Top + 1
                    Me.triangle8_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. An edge nudge starts from the piece's own Top or Left, and
    ''' only the free move calls Refresh.
    ''' </summary>
    Private Sub triangle8_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_3.MouseMoveEvent
        triangle8_3.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle8_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' 1 pixel down from the piece's own Top on each event. The pointer's Y is not
                    ' used in this branch.
                    formNewPos.Y = triangle8_3.Top + 1
                    Me.triangle8_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. The top test wins over the left test when both hold.
    ''' </summary>
    Private Sub triangle8_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_4.MouseMoveEvent
        triangle8_4.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle8_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_4.Top + 1
                    Me.triangle8_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. Raising happens even without the left button held.
    ''' </summary>
    Private Sub triangle8_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_5.MouseMoveEvent
        triangle8_5.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle8_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' 1 pixel down per move event from the piece's own Top.
                    formNewPos.Y = triangle8_5.Top + 1
                    Me.triangle8_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same drag rules as triangle8_1. Only the free-move branch repaints the form.
    ''' </summary>
    Private Sub triangle8_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle8_6.MouseMoveEvent
        triangle8_6.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle8_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle8_6.Top + 1
                    Me.triangle8_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle8_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle8_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle8_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same drag rules as triangle8_1, applied to triangle9_1. The position state is shared with
    ''' every other piece.
    ''' </summary>
    Private Sub triangle9_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_1.MouseMoveEvent
        triangle9_1.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle9_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y comes from the piece's own Top plus 1, not from the pointer.
                    formNewPos.Y = triangle9_1.Top + 1
                    Me.triangle9_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. The top edge is checked before the left edge.
    ''' </summary>
    Private Sub triangle9_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_2.MouseMoveEvent
        triangle9_2.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle9_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_2.Top + 1
                    Me.triangle9_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. The new Location is the pointer's position in Panel1 with no
    ''' grab offset.
    ''' </summary>
    Private Sub triangle9_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_3.MouseMoveEvent
        triangle9_3.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle9_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_3.Top + 1
                    Me.triangle9_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. An edge nudge adds 1 to the piece's own Top or Left on each event.
    ''' </summary>
    Private Sub triangle9_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_4.MouseMoveEvent
        triangle9_4.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle9_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_4.Top + 1
                    Me.triangle9_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. Refresh is called only on a free move.
    ''' </summary>
    Private Sub triangle9_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_5.MouseMoveEvent
        triangle9_5.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle9_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_5.Top + 1
                    Me.triangle9_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. The piece is raised on any move, then moved only when the
    ''' button is 1 and _mouseDown is True.
    ''' </summary>
    Private Sub triangle9_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle9_6.MouseMoveEvent
        triangle9_6.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle9_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle9_6.Top + 1
                    Me.triangle9_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle9_6.Left <= 1 Then
                        ' Reached only when the top test failed. X steps right by 1 from the
                        ' piece's own Left.
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle9_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle9_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same drag rules as triangle8_1, applied to triangle10_1. The position fields are shared with
    ''' all other pieces.
    ''' </summary>
    Private Sub triangle10_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_1.MouseMoveEvent
        triangle10_1.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle10_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' 1 pixel down per event. The pointer's Y is not used here.
                    formNewPos.Y = triangle10_1.Top + 1
                    Me.triangle10_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. The top test takes priority over the left test.
    ''' </summary>
    Private Sub triangle10_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_2.MouseMoveEvent
        triangle10_2.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle10_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_2.Top + 1
                    Me.triangle10_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_2.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_2.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. Only the free move repaints the form.
    ''' </summary>
    Private Sub triangle10_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_3.MouseMoveEvent
        triangle10_3.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle10_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_3.Top + 1
                    Me.triangle10_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_3.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_3.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. Location takes a copy of formNewPos, since Point is a
    ''' structure.
    ''' </summary>
    Private Sub triangle10_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_4.MouseMoveEvent
        triangle10_4.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle10_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_4.Top + 1
                    Me.triangle10_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_4.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_4.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. The piece is raised even when no button is held.
    ''' </summary>
    Private Sub triangle10_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_5.MouseMoveEvent
        triangle10_5.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle10_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_5.Top + 1
                    Me.triangle10_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_5.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_5.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_5.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle8_1. An edge nudge starts from the piece's own Top or Left.
    ''' </summary>
    Private Sub triangle10_6_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle10_6.MouseMoveEvent
        triangle10_6.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle10_6.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = triangle10_6.Top + 1
                    Me.triangle10_6.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle10_6.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        formNewPos.X = triangle10_6.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle10_6.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same drag rules as triangle8_1, for the single piece triangle11_1. Keep it in step with the
    ''' other eighteen handlers.
    ''' </summary>
    Private Sub triangle11_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle11_1.MouseMoveEvent
        triangle11_1.BringToFront()
        If e.button = 1 Then 'we want left button to move
            If _mouseDown = True Then 'if mouse is down
                If triangle11_1.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Y steps down 1 from the piece's own Top. For example, 0 becomes 1.
                    formNewPos.Y = triangle11_1.Top + 1
                    Me.triangle11_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    If triangle11_1.Left <= 1 Then
                        MouseNewPos = Panel1.PointToClient(MousePosition)
                        ' X steps right 1 from the piece's own Left. For example, 1 becomes 2,
                        ' while Y follows the pointer.
                        formNewPos.X = triangle11_1.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle11_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'if yes, we take the Point value (x,y)
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        Me.triangle11_1.Location = formNewPos
                        formPos = formNewPos
                        MouseCurrentPos = MouseNewPos
                        ' Synchronous repaint of the form and all pieces. It runs only on this
                        ' free-move branch.
                        Me.Refresh()  'to clean up all transparent pixel behind the triangle (that's cool)
                    End If
                End If
            End If
        End If
    End Sub

#End Region
End Class
