' Lets the user drag triangle picture controls around inside Panel1 with the left mouse button. A
' press with button value 1 on any of triangle41_2 through triangle61_6 sets the form's shared
' _mouseDown flag. The move handlers for triangle1_1 through triangle1_5 reposition their piece
' only while that flag is set and the move event also reports button value 1. On each such move
' the cursor is read in Panel1 client coordinates, and the piece's top-left corner is either
' placed at the cursor or, once the piece has reached the top or left threshold, stepped one pixel
' back inward. MouseNewPos, formNewPos, formPos and MouseCurrentPos are form fields shared by
' every move handler, so each handler overwrites the values the previous one left.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Records that a press with button value 1 began on this piece by setting the form-wide
    ''' _mouseDown flag. The flag is one field for the whole form, not one per piece, so this press
    ''' also satisfies the _mouseDown test in the move handlers for triangle1_1 to triangle1_5.
    ''' </summary>
    Private Sub triangle41_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_2.MouseDownEvent
        ' Only an exact value of 1 passes this test. Any other value, including one that combines
        ' button 1 with another button, falls through and leaves _mouseDown as it was.
        If e.button = 1 Then
            ' The handlers in this file only ever set the flag to True, so a later press with
            ' another button does not clear a True left by an earlier press.
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Same rule as triangle41_2. Nothing about which piece was pressed is stored, so the move
    ''' handlers cannot tell a press here from a press on any other piece.
    ''' </summary>
    Private Sub triangle41_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' First handler of the triangle42 row. Like each press handler in this file, it changes
    ''' nothing but _mouseDown and leaves the position fields untouched until a move event arrives.
    ''' </summary>
    Private Sub triangle42_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Press on triangle42_6. With _mouseDown True, a move over any triangle1_x piece while button
    ''' 1 is held starts dragging that piece, even though the press happened here.
    ''' </summary>
    Private Sub triangle42_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' The press handlers record no cursor position, so the first drag step after a press here uses
    ''' the cursor's Panel1 position directly, not an offset from where the button went down.
    ''' </summary>
    Private Sub triangle44_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' The sender argument is not used. The handler is tied to its control through its Handles
    ''' clause alone.
    ''' </summary>
    Private Sub triangle45_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Each press handler subscribes through its own Handles clause. A triangle control without
    ''' such a handler would not set _mouseDown when pressed.
    ''' </summary>
    Private Sub triangle46_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Setting the flag is the only action taken on a press, so no piece moves or repaints until a
    ''' MouseMove event with button value 1 arrives.
    ''' </summary>
    Private Sub triangle47_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Pressing again while _mouseDown is already True just writes True again, so repeated or
    ''' duplicate presses have no further effect.
    ''' </summary>
    Private Sub triangle48_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Writing one Boolean field is this handler's entire work. Only e.button is read from the
    ''' event argument.
    ''' </summary>
    Private Sub triangle49_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Press on triangle50_1. The test reads only the button value, so where on the control the
    ''' press lands makes no difference.
    ''' </summary>
    Private Sub triangle50_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' A press with any button value other than 1 is ignored here, so such a press on this piece
    ''' neither starts nor stops a drag.
    ''' </summary>
    Private Sub triangle52_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Setting the flag here does not move or raise triangle54_1 itself. Raising a piece happens
    ''' only in the move handlers, each of which calls BringToFront on its own control.
    ''' </summary>
    Private Sub triangle54_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' The test uses e.button from this control's own event, not the form-wide MouseButtons state.
    ''' </summary>
    Private Sub triangle55_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Press on triangle56_1. All press handlers share the single _mouseDown field, so the order in
    ''' which pieces are pressed does not matter.
    ''' </summary>
    Private Sub triangle56_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Unlike the move handlers, this handler makes no BringToFront call, so pressing a piece does
    ''' not by itself change its stacking order.
    ''' </summary>
    Private Sub triangle57_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Press on triangle58_1. Its effect on _mouseDown is the same whether or not a drag is already
    ''' under way.
    ''' </summary>
    Private Sub triangle58_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Press on triangle59_1, with the same one-test, one-assignment body as each press handler in
    ''' this file.
    ''' </summary>
    Private Sub triangle59_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Press on triangle60_1. It matches every other press handler here and does not reset any of
    ''' the position fields.
    ''' </summary>
    Private Sub triangle60_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' A drag that starts here and continues over a triangle1_x piece moves that piece, not this
    ''' one, because the move handlers in this file move only triangle1_1 to triangle1_5.
    ''' </summary>
    Private Sub triangle61_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Last press handler in the file, for triangle61_6. The move handlers below read the flag it
    ''' sets.
    ''' </summary>
    Private Sub triangle61_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle1_1. Its left-edge threshold is 10 pixels past the client left edge,
    ''' where the other four pieces use 1 pixel, so this piece is held further from the left edge.
    ''' </summary>
    Private Sub triangle1_1_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_1.MouseMoveEvent
        ' BringToFront runs before any button or flag test, so passing the cursor over triangle1_1
        ' with no button held still lifts it above its sibling controls.
        triangle1_1.BringToFront()
        ' The move event must also report exactly button value 1. The press flag alone is not
        ' enough, so releasing the button stops movement even while _mouseDown stays True.
        If e.button = 1 Then
            ' If no press has set _mouseDown, holding button 1 while moving over the piece does
            ' nothing beyond the BringToFront call above.
            If _mouseDown Then
                ' The top test runs first. In a corner where both the top and left thresholds are
                ' met, only the top nudge applies and X keeps following the cursor. The threshold
                ' is measured from the top of Panel1, the space the piece's Top
                ' is given in.
                If triangle1_1.Top <= 1 Then
                    ' The cursor is still read in this branch because MouseNewPos supplies X below
                    ' and is stored in MouseCurrentPos.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' X follows the cursor, so the piece can still slide sideways while held at
                    ' the top. For example, a cursor at client X 250 gives Left 250.
                    formNewPos.X = MouseNewPos.X
                    ' Y is not taken from the cursor here. It steps one pixel down from the piece's
                    ' own Top each event, so with Top at 0 the piece goes to Y 1.
                    ' Pulling back from the edge takes as many move events as pixels.
                    formNewPos.Y = triangle1_1.Top + 1
                    ' Unlike the free-move branch, no Me.Refresh call follows the Location change
                    ' in this branch.
                    triangle1_1.Location = formNewPos
                    ' formPos and MouseCurrentPos keep the last placed position and cursor
                    ' reading. This handler writes them but does not read them back.
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle1_1.Left <= 10 Then
                    ' This branch is reached when Top is 2 or more and Left is 10 or less. For
                    ' example, Left 10 qualifies, while Left 11 goes to the free move.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Mirror of the top nudge: X steps one pixel right from the piece's own Left,
                    ' for example 8 becomes 9, while Y follows the cursor.
                    formNewPos.X = triangle1_1.Left + 1
                    ' Y follows the cursor, so a cursor at client Y 120 gives Top 120 while Left
                    ' steps inward.
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_1.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free move. The cursor reading is taken in Panel1's client coordinates, with no
                    ' grab offset subtracted. The piece's top-left corner takes those coordinates,
                    ' so a cursor at client point (300, 200) gives Location (300, 200).
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Because the cursor point is used directly, a piece grabbed away from its
                    ' corner shifts on the first move so that its corner sits under the cursor.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    ' A cursor at client X 5 puts Left at 5. That meets the 10-pixel threshold, so
                    ' the next held move takes the left-nudge branch and sets Left to 6 instead of
                    ' following the cursor.
                    triangle1_1.Location = formNewPos
                    ' Me.Refresh repaints the form and its children immediately. This handler
                    ' calls it both before and after recording the new position, so each free move
                    ' repaints twice.
                    Me.Refresh()
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same structure as triangle1_1, but with a left threshold of 1 pixel. This piece can
    ''' therefore come nine pixels closer to the left edge before the nudge starts.
    ''' </summary>
    Private Sub triangle1_2_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_2.MouseMoveEvent
        ' The piece is raised to the front on every move event over it, whether or not a button is
        ' pressed.
        triangle1_2.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' Top values of 1, 0 or below all take this branch. For example, Top -3 becomes
                ' -2, so a piece placed past the edge climbs back one pixel per event.
                If triangle1_2.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' One-pixel downward step built on the piece's own Top, not on the cursor.
                    ' With Top at 40 the piece goes to 41.
                    formNewPos.Y = triangle1_2.Top + 1
                    triangle1_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle1_2.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' One-pixel step to the right from the piece's own Left; Y follows the
                    ' cursor.
                    formNewPos.X = triangle1_2.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' Free move: the piece's top-left corner takes the cursor's coordinates in Panel1
                    ' with no offset.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' A cursor at client point (80, 60) puts the piece's corner at (80, 60). With
                    ' Left 80 and Top 60, neither threshold applies on the next event.
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_2.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' A single Refresh runs after the state is recorded. The edge branches above
                    ' do not call Refresh.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle1_3. Its logic matches triangle1_2, with thresholds of 1 pixel on
    ''' both edges.
    ''' </summary>
    Private Sub triangle1_3_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_3.MouseMoveEvent
        ' Z-order is raised before the button test, so hovering alone reorders overlapping pieces.
        triangle1_3.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The Top threshold is checked before the Left one. Top 1 with Left 0 steps Top to
                ' 2, and Left then comes from the cursor.
                If triangle1_3.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Downward nudge of one pixel per move event, counted from the piece's
                    ' own Top.
                    formNewPos.Y = triangle1_3.Top + 1
                    triangle1_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle1_3.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Rightward nudge of one pixel per move event, counted from the piece's
                    ' own Left.
                    formNewPos.X = triangle1_3.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The cursor's client coordinates are used as they are. A reading of (-4, 70)
                    ' sets Left to -4, so the next held move takes the left-nudge branch.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_3.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh runs only in this branch, after formPos and MouseCurrentPos are
                    ' updated.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle1_4, with the same thresholds and branch order as triangle1_3.
    ''' </summary>
    Private Sub triangle1_4_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_4.MouseMoveEvent
        triangle1_4.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' The Top test comes before the Left test. Top 0 with Left 0 moves the piece to
                ' Top 1, with Left taken from the cursor.
                If triangle1_4.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Downward nudge of one pixel per move event, counted from the piece's
                    ' own Top.
                    formNewPos.Y = triangle1_4.Top + 1
                    triangle1_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle1_4.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Rightward nudge of one pixel per move event, counted from the piece's
                    ' own Left.
                    formNewPos.X = triangle1_4.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The piece's corner follows the cursor. A cursor at (150, 1) sets Top 1, so
                    ' the next held move takes the top-nudge branch and sets Top to 2.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_4.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Repaints after the move, as in the free-move branch of the other handlers.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag handler for triangle1_5, the last in the file. Its logic matches triangle1_2 to
    ''' triangle1_4.
    ''' </summary>
    Private Sub triangle1_5_MouseMoveEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_5.MouseMoveEvent
        ' Reordering happens on every MouseMove event for this control, including those where no
        ' drag takes place.
        triangle1_5.BringToFront()
        If e.button = 1 Then
            If _mouseDown Then
                ' From Top 0 the piece reaches 1 and then 2 over two held moves. At Top 2 the
                ' later branches resume, and the cursor's Y takes over again, which can put the
                ' piece back at the edge.
                If triangle1_5.Top <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    ' Downward nudge of one pixel per move event, counted from the piece's
                    ' own Top.
                    formNewPos.Y = triangle1_5.Top + 1
                    triangle1_5.Location = formNewPos
                    formPos = formNewPos
                    ' The nudge branches still store a fresh cursor reading, so MouseCurrentPos
                    ' stays current even when the piece does not follow the cursor.
                    MouseCurrentPos = MouseNewPos
                ElseIf triangle1_5.Left <= 1 Then
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    ' Rightward nudge of one pixel per move event, counted from the piece's
                    ' own Left.
                    formNewPos.X = triangle1_5.Left + 1
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                Else
                    ' formNewPos is reused across events and pieces. Each branch writes both X and
                    ' Y before setting Location, so no coordinate from an earlier drag carries
                    ' over.
                    MouseNewPos = Panel1.PointToClient(MousePosition)
                    formNewPos.X = MouseNewPos.X
                    formNewPos.Y = MouseNewPos.Y
                    triangle1_5.Location = formNewPos
                    formPos = formNewPos
                    MouseCurrentPos = MouseNewPos
                    ' Refresh ends the free-move branch, and no state changes after it.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

End Class
