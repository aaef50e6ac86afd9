Imports System.Runtime
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Components added to this container are disposed together with the form. A non-visual
    ''' component such as a Timer that is created without being added here is not released when the
    ''' form closes.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declare statements are implicitly Shared and default to Public access. This function can
    ''' therefore be called without an instance and from outside the form. Passing a nonzero value
    ''' to user32 BlockInput blocks keyboard and mouse input to all applications; passing zero
    ''' releases it. It returns zero when the call fails, for example when input is already blocked.
    ''' While input is blocked, this form's own clicks and drags stop as well. Every blocking call
    ''' needs a matching unblock on every exit path, including exceptions and closing the form.
    ''' Otherwise the user has no input until the blocking thread calls again with zero or exits, or
    ''' presses Ctrl+Alt+Del, which releases the block.
    ''' </summary>
    Declare Function BlockInput Lib "user32" (ByVal fBlockIt As Integer) As Integer

    ''' <summary>
    ''' Point is a structure, so storing one keeps a copy. Later cursor movement does not change a
    ''' position already saved here. Both fields start at (0, 0) until assigned. For a drag, the two
    ''' cursor positions must be in the same coordinate space. Mixing screen and client coordinates
    ''' shifts the result by the form's own location.
    ''' </summary>
    Private MouseCurrentPos As Point
    Private MouseNewPos As Point

    ''' <summary>
    ''' For the window to follow the cursor without jumping, the form must move by exactly the
    ''' cursor's shift. formPos and the starting cursor position therefore have to be captured at
    ''' the same moment. Example: the form is at (50, 40) and the button goes down at screen (100,
    ''' 100). The cursor then moves to (130, 90), a shift of (+30, −10). The form's new position is
    ''' (80, 30). If formPos is captured at a different moment from the cursor position, the window
    ''' lurches by the difference on the first move.
    ''' </summary>
    Private formPos As Point
    Private formNewPos As Point

    ''' <summary>
    ''' Dim at class level declares a Private field, and a Boolean starts as False. A mouse move
    ''' before any button press therefore sees no drag in progress. The flag has to be cleared again
    ''' when the button is released. If it stays True, later mouse moves keep repositioning the
    ''' window with no button held.
    ''' </summary>
    Dim _mouseDown As Boolean
End Class
