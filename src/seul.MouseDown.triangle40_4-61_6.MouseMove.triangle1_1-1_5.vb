' Lets the user drag picture tiles around inside Panel1 with the left mouse button. Each tile in
' one group has a MouseDown handler that sets the shared _mouseDown flag on a left press. The
' MouseMove handlers of a second group read that flag together with the live button value before
' moving their tile. A move handler first raises its tile. If the drag is armed, it then either
' nudges the tile one pixel away from the top or left edge or puts the tile's top-left corner at
' the cursor, converted to Panel1 client coordinates. The fields formNewPos, formPos and
' MouseCurrentPos belong to the form and are shared by every move handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

#Region "declaration variables"
#End Region

#Region "code de déplacement"


    ''' <summary>
    ''' A left press arms dragging. Button value 1 is the left button, and any other value returns
    ''' without touching _mouseDown, so that press neither sets nor clears the flag.
    ''' </summary>
    Private Sub triangle40_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_4.MouseDownEvent
        If e.button = 1 Then
            ' _mouseDown is one form-level Boolean, so it records only that a left press happened
            ' on some tile, not which tile or at what point.
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The Handles clause binds this method to the WithEvents field triangle40_5, so renaming or
    ''' removing that control stops this clause from compiling.
    ''' </summary>
    Private Sub triangle40_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' sender is never read. The tile is known only from which handler runs, since each control has
    ''' its own copy of the same body.
    ''' </summary>
    Private Sub triangle40_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' No cursor position is captured on the press, so the move handlers later put a tile's corner
    ''' at the cursor instead of keeping the offset of the point that was grabbed.
    ''' </summary>
    Private Sub triangle41_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' A second left press while the flag is already True assigns the same value again and changes
    ''' nothing.
    ''' </summary>
    Private Sub triangle41_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' These handlers only ever assign True, so once any tile here gets a left press, the move
    ''' handlers treat the drag as armed until the flag is set back to False.
    ''' </summary>
    Private Sub triangle41_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The move handlers test this flag and their own event's button value, never which tile
    ''' received the press, so arming here is not tied to this tile.
    ''' </summary>
    Private Sub triangle41_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The test is an exact match on 1, not a bit test, so only a reported value of exactly 1 arms
    ''' the flag.
    ''' </summary>
    Private Sub triangle41_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle41_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Every handler in this group has the same body, and changing the arming rule in only some of
    ''' them would make those tiles respond differently from the rest.
    ''' </summary>
    Private Sub triangle42_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle42_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle42_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Setting the flag is the only effect of a press. Raising the tile and repainting happen in
    ''' the move handlers, not here.
    ''' </summary>
    Private Sub triangle42_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle42_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle42_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle43_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' A right or middle press on this tile leaves an earlier armed flag True, because the non-left
    ''' path does nothing.
    ''' </summary>
    Private Sub triangle43_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle43_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle43_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle43_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' For a drag to start, this press must come before the MouseMove events that check the flag. A
    ''' move with the left button held and the flag still False leaves tiles where they are.
    ''' </summary>
    Private Sub triangle43_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle44_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle44_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle44_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle44_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The event argument type comes from the TransPicture ActiveX wrapper, and button is read as
    ''' that class exposes it, with the same value 1 for the left button as in the move handlers.
    ''' </summary>
    Private Sub triangle44_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle44_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle45_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle45_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle45_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' As with every handler in this group, the outcome depends only on e.button. The tile's
    ''' position, size and z-order are not consulted.
    ''' </summary>
    Private Sub triangle45_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle45_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle45_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle46_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle46_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Pressing this tile arms the same shared flag as pressing any other tile in the group, so
    ''' which tile took the press cannot be recovered later.
    ''' </summary>
    Private Sub triangle46_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle46_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle46_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle46_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle47_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' A right press here after an earlier left press does not disarm dragging, because nothing in
    ''' this body writes False.
    ''' </summary>
    Private Sub triangle47_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle47_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle47_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle47_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle47_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle48_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Only this tile's own MouseDownEvent reaches this method, through its Handles clause. Presses
    ''' on the panel or the form itself do not set the flag through it.
    ''' </summary>
    Private Sub triangle48_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle48_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle48_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle48_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle48_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle49_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Repeated left presses on this or any other tile in the group leave the flag True, with no
    ''' count of presses kept.
    ''' </summary>
    Private Sub triangle49_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle49_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle49_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle49_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle49_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle50_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The left-press check must stay ahead of the assignment, or right and middle presses would
    ''' arm dragging too.
    ''' </summary>
    Private Sub triangle50_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle50_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle50_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle50_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle50_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle51_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The flag set here is the same field that every move handler reads before moving its tile.
    ''' </summary>
    Private Sub triangle51_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle51_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle51_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle51_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle51_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle52_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' No coordinates are read from e, so where inside the tile the press landed has no effect on
    ''' the later drag.
    ''' </summary>
    Private Sub triangle52_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle52_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle52_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle52_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle52_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle53_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Only value 1 arms the flag. A press reported with value 2 or 4 skips the assignment.
    ''' </summary>
    Private Sub triangle53_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle53_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle53_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle53_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle53_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle54_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Like the others, this handler only assigns True. Whether a drag is still armed depends on
    ''' the flag's last assignment anywhere in the form.
    ''' </summary>
    Private Sub triangle54_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle54_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle54_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle54_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle54_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle55_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Arming here lets a later move event whose own button value is 1 proceed past the flag test
    ''' in the move handlers.
    ''' </summary>
    Private Sub triangle55_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle55_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle55_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle55_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle55_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle56_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The Handles clause names triangle56_2 directly, so this binding follows the control's field
    ''' name and not its position in the form.
    ''' </summary>
    Private Sub triangle56_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle56_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle56_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle56_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle56_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle57_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' A left press on this tile does not bring it to the front. Only the move handlers change
    ''' z-order.
    ''' </summary>
    Private Sub triangle57_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle57_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle57_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle57_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle57_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle58_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' sender and all of e except button go unused, so changing the event's other arguments has no
    ''' effect on this handler.
    ''' </summary>
    Private Sub triangle58_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle58_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle58_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle58_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle58_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle59_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' This body matches every other handler in the group. Keep it identical when editing so that
    ''' all tiles arm the drag the same way.
    ''' </summary>
    Private Sub triangle59_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle59_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle59_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle59_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle59_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle60_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' The flag is form-wide, so a left press here arms dragging for the move handlers even though
    ''' they belong to other tiles.
    ''' </summary>
    Private Sub triangle60_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle60_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle60_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Same left-press rule as the handlers above.
    ''' </summary>
    Private Sub triangle60_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_5.MouseDownEvent
        ' The equality test excludes every button value other than 1, so only left presses reach
        ' the assignment.
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle60_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle61_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_1.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Setting True again when the flag is already True is harmless and leaves the form state as it
    ''' was.
    ''' </summary>
    Private Sub triangle61_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_2.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle61_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_3.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle61_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_4.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    Private Sub triangle61_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_5.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' This is the last handler of the group, and like every one before it, it can only set the
    ''' flag, never clear it.
    ''' </summary>
    Private Sub triangle61_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_6.MouseDownEvent
        If e.button = 1 Then
            Me._mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Raises triangle1_1 on every move event, then drags it only while the left button is held and
    ''' the shared flag is set. Of the three placement rules, the top-edge test runs first, then the
    ''' left-edge test, whose threshold here is 10 instead of the 1 used by the other move handlers.
    ''' </summary>
    Private Sub triangle1_1_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_1.MouseMoveEvent
        ' BringToFront runs before any button test, so just passing the cursor over this tile
        ' lifts it above its sibling controls in z-order.
        Me.triangle1_1.BringToFront()
        ' Both checks must hold: the live button value of this move event and the flag set by a
        ' MouseDown. A released button stops the drag even while the flag stays True.
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' A Top of 0 or 1 counts as the edge, and Top is tested before Left. A tile at Top
                ' 0 therefore moves to Top 1 and then Top 2 over two events before the Left rule
                ' is tested at all.
                If Me.triangle1_1.Top <= 1 Then
                    ' MousePosition is in screen coordinates, and PointToClient turns it into
                    ' Panel1 client coordinates. The result goes straight into Location, which
                    ' Windows Forms reads relative to the tile's parent, so the two agree when
                    ' Panel1 is that parent.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' X follows the cursor even on the top edge. For example, a cursor at (150,
                    ' -4) with Top 0 gives a Location of (150, 1).
                    Me.formNewPos.X = Me.MouseNewPos.X
                    ' Y ignores the cursor here and moves down one pixel from the tile's own Top
                    ' on each event. For example, a Top of 0 gives 1, and a
                    ' further move gives 2. This repeats until the top test no longer matches.
                    Me.formNewPos.Y = Me.triangle1_1.Top + 1
                    ' formNewPos is shared by every move handler, but each branch writes both X
                    ' and Y before this assignment, so no value left by an earlier tile reaches
                    ' Location.
                    Me.triangle1_1.Location = formNewPos
                    ' formPos and MouseCurrentPos keep the last placement and cursor point. The
                    ' handlers here write them but do not read them back.
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                ElseIf Me.triangle1_1.Left <= 10 Then
                    ' Because Y follows the cursor in this branch, a cursor at or above Panel1's
                    ' top can bring Top to 1 or less, and the next event then returns to the
                    ' top-edge rule.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' This mirrors the top-edge rule on the other axis. X moves right one pixel
                    ' from the tile's own Left, while Y follows the cursor. For example, a
                    ' Left of 5 gives 6.
                    Me.formNewPos.X = Me.triangle1_1.Left + 1
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_1.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                Else
                    ' Neither edge rule matched, so the tile's top-left corner jumps to the
                    ' cursor. A cursor at (200, 130) in Panel1 coordinates gives a Location of
                    ' (200, 130), whatever point inside the tile was pressed.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    ' Y is the raw cursor value, which can be 1 or less, or negative when the
                    ' cursor is above Panel1. The next event then hands the tile to the top-edge
                    ' rule.
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_1.Location = formNewPos
                    ' Refresh redraws the whole form and its child controls at once. This branch
                    ' redraws twice, right after the move and again after the stored points
                    ' change, while the edge branches do not redraw.
                    Me.Refresh()
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same three rules to triangle1_2, but both edge thresholds are 1. With Top above
    ''' 1, a Left of 2 already falls through to the cursor rule.
    ''' </summary>
    Private Sub triangle1_2_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_2.MouseMoveEvent
        ' The tile is raised on every move event, whether or not a button is down or a drag is
        ' armed.
        Me.triangle1_2.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' Take a cursor that stays above the panel at Y -3. The cursor rule sets Top to
                ' -3, then the top rule moves it to -2, -1, 0, 1 and 2 over five events. At Top 2
                ' either the left rule or the cursor rule sets Y back to -3, and the cycle repeats
                ' while the cursor stays there.
                If Me.triangle1_2.Top <= 1 Then
                    ' The cursor point is converted even in this branch because X still follows
                    ' it.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    ' The one-pixel step starts from the tile's own Top.
                    Me.formNewPos.Y = Me.triangle1_2.Top + 1
                    Me.triangle1_2.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                ElseIf Me.triangle1_2.Left <= 1 Then
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' X moves right one pixel from the tile's own Left, and Y follows the cursor.
                    Me.formNewPos.X = Me.triangle1_2.Left + 1
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_2.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                Else
                    ' In this branch both coordinates come from the cursor, so the tile's corner
                    ' follows the pointer exactly.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_2.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                    ' Unlike triangle1_1, this branch redraws only once, after the new Location
                    ' and both stored points are set.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle1_3 by the same rules: the top test runs first, both edge thresholds are 1,
    ''' and only the cursor branch redraws the form.
    ''' </summary>
    Private Sub triangle1_3_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_3.MouseMoveEvent
        ' Raising comes before the drag checks, so this tile stays on top of any tile it passes
        ' over while dragged.
        Me.triangle1_3.BringToFront()
        If e.button = 1 Then
            If Me._mouseDown = True Then
                ' X still follows the cursor here. A tile at Top 0 with the cursor at X -8 lands
                ' at (-8, 1). The next event is still a top-edge case at Top 1 and gives (-8, 2),
                ' and only then can the Left rule act on the negative Left.
                If Me.triangle1_3.Top <= 1 Then
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    ' Y moves down one pixel from the tile's own Top, and X keeps following the
                    ' cursor.
                    Me.formNewPos.Y = Me.triangle1_3.Top + 1
                    Me.triangle1_3.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                ElseIf Me.triangle1_3.Left <= 1 Then
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' X moves right one pixel from the tile's own Left, and Y keeps following the
                    ' cursor.
                    Me.formNewPos.X = Me.triangle1_3.Left + 1
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_3.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                Else
                    ' Both edge rules failed, so Top and Left are each above 1 and the tile can be
                    ' placed wherever the cursor is.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_3.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                    ' The form is redrawn only after the tile's Location and both stored points
                    ' have been set.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle1_4 with the same rules as triangle1_3. All move handlers write the same
    ''' form-level fields, so formPos and MouseCurrentPos hold whatever the last tile moved left in
    ''' them.
    ''' </summary>
    Private Sub triangle1_4_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_4.MouseMoveEvent
        Me.triangle1_4.BringToFront()
        ' A move event with a button value other than 1 skips all placement, though the tile has
        ' already been raised above.
        If e.button = 1 Then
            ' The flag here is the one any left press in the MouseDown group sets, so a press on a
            ' different tile also satisfies this test.
            If Me._mouseDown = True Then
                ' Top is read from the tile's position after the previous event's move, so each
                ' one-pixel nudge builds on the last.
                If Me.triangle1_4.Top <= 1 Then
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    ' Y moves down one pixel from the tile's own Top, and X keeps following the
                    ' cursor.
                    Me.formNewPos.Y = Me.triangle1_4.Top + 1
                    Me.triangle1_4.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                ElseIf Me.triangle1_4.Left <= 1 Then
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' X moves right one pixel from the tile's own Left, and Y keeps following the
                    ' cursor.
                    Me.formNewPos.X = Me.triangle1_4.Left + 1
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_4.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                Else
                    ' Each coordinate comes from the cursor, so the tile's top-left corner follows
                    ' the pointer with no offset kept from the press.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_4.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                    ' This redraw, at the end of the cursor branch, is the only one in this
                    ' handler. Edge nudges rely on the Location change alone to show the move.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drags triangle1_5 with the same three rules and thresholds of 1. It also raises the tile on
    ''' every move and writes the shared placement fields like the other move handlers.
    ''' </summary>
    Private Sub triangle1_5_MouseMoveEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_5.MouseMoveEvent
        Me.triangle1_5.BringToFront()
        If e.button = 1 Then
            ' The flag comes from the MouseDown group and is never cleared in these handlers, so a
            ' held left button alone decides whether a drag continues once any left press has
            ' armed it.
            If Me._mouseDown = True Then
                ' A tile at Top -2 moves to -1, 0, 1 and then 2, one pixel per event, before the
                ' Left test is reached.
                If Me.triangle1_5.Top <= 1 Then
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    ' Y moves down one pixel from the tile's own Top, and X keeps following the
                    ' cursor.
                    Me.formNewPos.Y = Me.triangle1_5.Top + 1
                    Me.triangle1_5.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                ElseIf Me.triangle1_5.Left <= 1 Then
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    ' X moves right one pixel from the tile's own Left, and Y keeps following the
                    ' cursor.
                    Me.formNewPos.X = Me.triangle1_5.Left + 1
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_5.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                Else
                    ' A cursor at (40, 60) in Panel1 coordinates places the tile's corner at (40,
                    ' 60), as long as Top and Left were both above 1 before the move.
                    Me.MouseNewPos = Me.Panel1.PointToClient(MousePosition)
                    Me.formNewPos.X = Me.MouseNewPos.X
                    Me.formNewPos.Y = Me.MouseNewPos.Y
                    Me.triangle1_5.Location = formNewPos
                    Me.formPos = formNewPos
                    Me.MouseCurrentPos = MouseNewPos
                    ' The redraw comes after all stored points are updated, so the form repaints
                    ' with this tile at its new Location.
                    Me.Refresh()
                End If
            End If
        End If
    End Sub

#End Region

End Class
