' Lets pieces inside Panel1 be dragged: 138 press handlers, for triangle39_1 through triangle61_6,
' set the shared flag _mouseDown when the reported button is 1, and the move handlers for
' triangle1_1 to triangle1_4 move their piece only while that flag is set and the move event also
' reports button 1. Each move handler raises its piece, converts Control.MousePosition into Panel1
' coordinates, and either steps the piece one pixel away from Panel1's top or left edge or puts
' its top-left corner on the cursor. The flag is not tied to one piece, and none of these handlers
' sets it back to False.
Imports System.Media
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each press handler is bound by its Handles clause to one piece's MouseDownEvent and does not
    ''' use sender, so the piece is known from the handler itself. This one, like every press
    ''' handler after it, only records that a press happened; it stores no cursor coordinates and
    ''' does not note which piece was pressed.
    ''' </summary>
    Private Sub triangle39_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_1.MouseDownEvent
        ' Only a button value of exactly 1 arms the drag. Any other value, including 0, returns
        ' without touching _mouseDown, so a press with another button leaves the flag as an
        ' earlier press left it.
        If (e.button = 1) Then
            ' _mouseDown is one field for the whole form, not one per piece, and it is the same
            ' flag the move handlers for triangle1_1 to triangle1_4 test. A second press while it
            ' is already True changes nothing.
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Identical to the handler above apart from the piece named in Handles; no shared routine is
    ''' called, so changing the press rule means editing every one of these handlers in the same
    ''' way.
    ''' </summary>
    Private Sub triangle39_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle39_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle39_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle39_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle39_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' From triangle40_1 onward the pattern repeats: the groups numbered 39 to 61 each have six
    ''' handlers, _1 to _6, and all of them write to the one _mouseDown flag.
    ''' </summary>
    Private Sub triangle40_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' A press on this piece arms the flag exactly as a press on triangle39_1 does; the move
    ''' handlers cannot tell which piece was pressed, because only a Boolean is stored.
    ''' </summary>
    Private Sub triangle43_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' The button test reads a single integer field of the ActiveX event arguments; nothing else in
    ''' e is read, so where on the piece the press lands makes no difference.
    ''' </summary>
    Private Sub triangle46_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' The press handler neither raises nor moves the piece; raising happens in the move handlers,
    ''' which call BringToFront on every move event, pressed or not.
    ''' </summary>
    Private Sub triangle50_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' A press handler must run before a move handler can drag anything, because each move handler
    ''' returns at its _mouseDown test while the flag is False.
    ''' </summary>
    Private Sub triangle54_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_1.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_2.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_3.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_4.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_5.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' This last press handler ends the run of 138; the move handlers that follow are the only code
    ''' here that reads _mouseDown.
    ''' </summary>
    Private Sub triangle61_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_6.MouseDownEvent
        If (e.button = 1) Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle1_1 inside Panel1 while button 1 is reported and _mouseDown is set. Each
    ''' accepted event reads the cursor afresh and picks one of three placements in a fixed order:
    ''' the top-edge nudge, then the left-edge nudge with this piece's wider margin, then free
    ''' following. Only the free branch repaints the form.
    ''' </summary>
    Private Sub triangle1_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_1.MouseMoveEvent
        ' BringToFront runs before either test, so the piece is raised in its container's z-order
        ' on every move event over it, even when no button is held and nothing moves.
        triangle1_1.BringToFront()
        ' The button value is checked on the move event itself as well as through the flag; a move
        ' reported with button 0 does nothing even while _mouseDown is True.
        If (e.button = 1) Then
            ' The flag may have been set by a press on any of the 138 pieces wired above, not
            ' necessarily this one, because every press handler writes the same field.
            If _mouseDown Then
                ' The top-edge test comes before the left-edge test. A piece that touches both
                ' edges is pushed down only, and its X follows the cursor. Top is measured
                ' relative to the piece's container, Panel1, whose top edge is 0. The test
                ' fires when Top is at most 1.
                If (triangle1_1.Top) <= 1 Then
                    ' The position is read fresh from Control.MousePosition rather than taken from
                    ' e, and converted from screen coordinates to Panel1's, those of the piece's
                    ' Location.
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    ' Only X follows the cursor in this branch; the vertical position comes from
                    ' the piece itself on the next line, so moving the cursor up or down has no
                    ' effect until the piece leaves the top zone.
                    formNewPos.X = MouseNewPos.X
                    ' The piece moves down by one pixel for each move event that it spends at the
                    ' top edge. The step starts from the piece's own Top. For example, at Top 0 this
                    ' sets 1.
                    formNewPos.Y = triangle1_1.Top + 1
                    ' The X from Control.MousePosition, converted to the container's coordinates,
                    ' is assigned directly as the piece's X, so the piece stays under the cursor.
                    triangle1_1.Location = formNewPos
                    ' formPos receives the coordinates just applied to the piece; each branch of
                    ' each move handler here sets it right after moving the piece, so it holds the
                    ' latest placement.
                    formPos = formNewPos

                    ' MouseCurrentPos is set to the converted cursor point although the piece's Y
                    ' did not follow it. For example, a cursor at (50, -8) in Panel1 with Top 0
                    ' gives formPos (50, 1) but MouseCurrentPos (50, -8).
                    MouseCurrentPos = MouseNewPos
                Else
                    ' This piece treats the left edge as reached within 10 pixels of Panel1's left edge. The
                    ' other three triangle1 pieces use a margin of 1, so each piece gets a
                    ' different-sized zone along the left side.
                    If (triangle1_1.Left) <= 10 Then
                        ' Reached only when Top is greater than 1, so a piece in the top-left
                        ' corner never gets here; the fresh cursor read supplies only the Y
                        ' coordinate in this branch.
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        ' The piece moves right by one pixel for each move event that it spends at
                        ' the left edge. The step starts from the piece's own Left. For
                        ' example, at Left 5 the piece goes to X 6 and the cursor's Y.
                        formNewPos.X = triangle1_1.Left + 1
                        ' Y follows the cursor, so if the cursor is near or above Panel1's top
                        ' edge the next event sees Top at most 1 and switches to the top branch.
                        formNewPos.Y = MouseNewPos.Y
                        triangle1_1.Location = formNewPos
                        ' Neither edge branch calls Me.Refresh; only the free branch below forces
                        ' a repaint of the form.
                        formPos = formNewPos

                        ' With the 10-pixel margin, a piece at Left 3 needs eight move events to
                        ' reach 11. The next event takes the free branch and puts X back on the
                        ' cursor, which returns the piece to this zone if the cursor is still
                        ' within 10 pixels of the edge.
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Free branch, reached when Top is above 1 and Left above 10: both
                        ' coordinates come from the cursor, with no limit applied, so a cursor
                        ' outside Panel1 gives coordinates outside it and the piece follows.
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' The piece's top-left corner is placed at the cursor's Panel1
                        ' coordinates. The drag does not keep the offset between the cursor and
                        ' the corner at the moment of the press, so the piece jumps on the first
                        ' move.
                        triangle1_1.Location = formNewPos
                        ' Refresh invalidates and repaints the form and its children at once; it
                        ' is called again after the fields are updated, so this branch repaints
                        ' twice per event, the first time right after the piece moves.
                        Me.Refresh()
                        formPos = formNewPos

                        MouseCurrentPos = MouseNewPos
                        ' The second repaint runs after formPos and MouseCurrentPos hold the new
                        ' point, so both repaints complete inside this handler.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag logic as triangle1_1, but with a 1-pixel left margin and a single Refresh, placed
    ''' after the position fields are updated.
    ''' </summary>
    Private Sub triangle1_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_2.MouseMoveEvent
        triangle1_2.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' The top test takes precedence over the left test, as for the other pieces. It
                ' compares the container-relative Top with the container's top edge plus 1.
                If (triangle1_2.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    ' The cursor's X is taken in Panel1 coordinates, so the horizontal drag
                    ' continues while the piece is held at the top.
                    formNewPos.X = MouseNewPos.X
                    ' This is a one-pixel downward step from this piece's own Top.
                    formNewPos.Y = triangle1_2.Top + 1
                    triangle1_2.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos
                Else
                    ' With a margin of 1, a piece at Left 2 already follows the cursor freely. A
                    ' piece the free branch left at a negative Left is stepped back one pixel per
                    ' event; from -5 it takes seven events to reach 2.
                    If (triangle1_2.Left) <= 1 Then
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        ' This is a one-pixel step to the right from this piece's own Left. For
                        ' example, at Left 1 the piece goes to 2.
                        formNewPos.X = triangle1_2.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle1_2.Location = formNewPos
                        formPos = formNewPos

                        ' In this branch formPos and MouseCurrentPos differ in X: the piece's X
                        ' came from its own Left, while MouseCurrentPos keeps the cursor's X.
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Reached when Top and Left both exceed 1; both coordinates then come from
                        ' the cursor.
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        ' The top-left corner is set to the cursor's Panel1 coordinates, as in the
                        ' other handlers.
                        triangle1_2.Location = formNewPos
                        formPos = formNewPos

                        MouseCurrentPos = MouseNewPos
                        ' Refresh is called once, after all fields are written, whereas
                        ' triangle1_1's handler also repaints right after moving the piece.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle1_3 by the same rules as triangle1_2: a 1-pixel margin on both edges, the top
    ''' test first, and a single repaint in the free branch only.
    ''' </summary>
    Private Sub triangle1_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_3.MouseMoveEvent
        ' Raising the piece on each move event means the piece most recently hovered ends up in
        ' front; where pieces overlap, the order is set by whichever move handler ran last.
        triangle1_3.BringToFront()
        If (e.button = 1) Then
            If _mouseDown Then
                ' Top at most 1 includes negative values, so a piece left partly above Panel1 is
                ' also stepped down here, one pixel per event from its current Top; from Top -3 it
                ' takes five events to reach 2.
                If (triangle1_3.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' The Y step builds on this piece's own Top.
                    formNewPos.Y = triangle1_3.Top + 1
                    triangle1_3.Location = formNewPos
                    formPos = formNewPos

                    MouseCurrentPos = MouseNewPos
                Else
                    ' Checked only after the top test failed, so here Top is at least 2.
                    If (triangle1_3.Left) <= 1 Then
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        ' The X step builds on this piece's own Left. For example, 1 becomes 2,
                        ' and Y follows the cursor.
                        formNewPos.X = triangle1_3.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle1_3.Location = formNewPos
                        formPos = formNewPos

                        MouseCurrentPos = MouseNewPos
                    Else
                        ' For example, a cursor that converts to (120, 45) in Panel1 places the
                        ' piece at (120, 45), and formPos and MouseCurrentPos both become (120,
                        ' 45).
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle1_3.Location = formNewPos
                        formPos = formNewPos

                        MouseCurrentPos = MouseNewPos
                        ' The repaint comes last, after formPos and MouseCurrentPos are updated.
                        Me.Refresh()
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drags triangle1_4 with the 1-pixel margins and test order of triangle1_2 and triangle1_3;
    ''' only the free branch repaints.
    ''' </summary>
    Private Sub triangle1_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_4.MouseMoveEvent
        triangle1_4.BringToFront()
        ' The button check and the flag check are nested, so both must hold; neither alone moves
        ' the piece.
        If (e.button = 1) Then
            If _mouseDown Then
                ' The limit is inclusive, so a piece at Top 1 gets one more step, to 2; only from
                ' there do the left and free branches apply.
                If (triangle1_4.Top) <= 1 Then
                    MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                    formNewPos.X = MouseNewPos.X
                    ' This adds one pixel to the piece's own Top. Repeated move events at the top
                    ' keep adding to it, for example 0, then 1, then 2.
                    formNewPos.Y = triangle1_4.Top + 1
                    triangle1_4.Location = formNewPos
                    formPos = formNewPos

                    ' In the top branch MouseCurrentPos keeps the cursor's Y, although the piece
                    ' took its own Top plus 1.
                    MouseCurrentPos = MouseNewPos
                Else
                    ' The margin is 1 pixel past Panel1's left edge.
                    If (triangle1_4.Left) <= 1 Then
                        ' Here Top is at least 2 and Left is at most 1.
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        ' This adds one pixel to the piece's own Left, and Y is taken from the
                        ' cursor.
                        formNewPos.X = triangle1_4.Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        triangle1_4.Location = formNewPos
                        formPos = formNewPos

                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Free branch: the piece's top-left corner goes to the cursor's Panel1
                        ' coordinates.
                        MouseNewPos = Panel1.PointToClient(Control.MousePosition())
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        triangle1_4.Location = formNewPos
                        formPos = formNewPos

                        MouseCurrentPos = MouseNewPos
                        ' This handler's single repaint follows the field updates, as in the
                        ' handlers for triangle1_2 and triangle1_3.
                        Me.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

End Class
