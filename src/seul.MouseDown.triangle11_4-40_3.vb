' Raises the flag _mouseDown when the left mouse button goes down on any of the AxTransPicture
' pieces named triangle11_4 through triangle40_3. Each piece's MouseDownEvent reaches its own
' Private handler through a Handles clause, and every handler runs the same one-line test on
' e.button before writing True to the shared field. The handlers never read the flag and never set
' it back to False, so only code outside them can lower it again. No handler calls another, and
' the order in which pieces are pressed does not change the outcome. The Inherits Form line here
' must name the same base as any other partial declaration of seul that also states one.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Each piece has its own handler, bound through its Handles clause, and every handler has the
    ''' same body. A piece whose control is not named in a Handles clause here does not raise the
    ''' flag when pressed, so a new piece needs its own handler or an entry in an existing Handles
    ''' list. Handles needs the control field to exist with events, so renaming or removing a piece
    ''' control stops this file from compiling until the matching handler is changed too. Neither
    ''' sender nor the press position in e is read, so the flag carries no piece identity and no
    ''' coordinates.
    ''' </summary>
    Private Sub triangle11_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_4.MouseDownEvent
        ' The ActiveX mouse event reports buttons with the Visual Basic 6 codes: 1 for the left
        ' button, 2 for the right and 4 for the middle. Only a press whose value is exactly 1 sets
        ' the flag. A right or middle press leaves the flag unchanged, so a flag raised by an
        ' earlier left press stays True. Shift, Ctrl and Alt are not checked, so a left press with
        ' any of them held still sets the flag. Setting True when the flag is already True changes
        ' nothing, so repeated presses on the same piece or on different pieces leave it as it
        ' was.
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Answers presses on triangle11_5 alone; triangle11_4 and triangle11_6 run their own handlers,
    ''' and since all three write the same field, the end state is the same whichever one takes the
    ''' left press.
    ''' </summary>
    Private Sub triangle11_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_5.MouseDownEvent
        ' Worked trace: with the flag False, a left press arrives with e.button = 1, the test
        ' passes and the flag becomes True; a right press arrives with 2, the single-line If has
        ' no Else, so the Sub returns and the flag stays False.
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Last of the triangle11 names, which start at suffix _4 here; from triangle12 through
    ''' triangle39 each first number has six handlers, _1 to _6, and triangle40 stops at _3.
    ''' </summary>
    Private Sub triangle11_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Only the Handles clause ties this method to triangle12_1; the method name plays no part in
    ''' the binding, so renaming the Sub keeps it answering the same control as long as nothing else
    ''' calls it by its old name.
    ''' </summary>
    Private Sub triangle12_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle12_1.MouseDownEvent
        ' The test is plain equality with 1, not a bit test: a value of 3, with both the 1 and the
        ' 2 bit set, does not equal 1, so the assignment is skipped and the flag keeps whatever
        ' value it had.
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' The parameter list must still match the MouseDownEvent delegate: changing e to a type the
    ''' event argument cannot convert to makes the Handles clause fail to compile, while sender can
    ''' stay Object because any control converts to it.
    ''' </summary>
    Private Sub triangle12_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle12_2.MouseDownEvent
        ' The body's only effect is this one field write; it redraws nothing, moves no focus and
        ' leaves e untouched, so whatever the control itself does with the press is not influenced
        ' here.
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Handles follows whatever object the WithEvents field triangle12_3 holds at the time:
    ''' assigning a different control to that field moves this handler onto it, and assigning
    ''' Nothing detaches it, after which left presses on the old control no longer raise the flag.
    ''' </summary>
    Private Sub triangle12_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle12_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Private keeps this handler out of reach of code outside seul, but inside the class it is an
    ''' ordinary method, so calling it directly with an argument whose button is 1 raises the flag
    ''' just as a real left press on triangle12_4 would.
    ''' </summary>
    Private Sub triangle12_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle12_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Events from ActiveX controls hosted on a Windows Forms form run on the form's UI thread, one
    ''' message at a time, so this write never overlaps another handler's write or a read of
    ''' _mouseDown made on that thread.
    ''' </summary>
    Private Sub triangle12_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle12_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Ends the triangle12 group; six left presses on triangle12_1 through triangle12_6, in any
    ''' order, leave the flag exactly where a single left press would: True.
    ''' </summary>
    Private Sub triangle12_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle12_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' triangle13_1 is a field of its own, not an element of an array, so neither the pieces nor
    ''' these handlers can be reached by index; code that must cover every piece has to name each
    ''' one, as these Handles clauses do.
    ''' </summary>
    Private Sub triangle13_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle13_1.MouseDownEvent
        ' In this single-line If there is no End If: a further statement added after a colon on
        ' the same line would also depend on the test, while one placed on the next line would run
        ' outside the If on every press of any button.
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle13_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle13_2.MouseDownEvent
        ' Visual Basic is case-insensitive, so e.button here and e.Button elsewhere name the same
        ' member of the event argument; only the spelling differs, never the value read.
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Only MouseDownEvent is handled: releasing the button over triangle13_3 runs none of these
    ''' handlers, so they do not lower the flag when the button comes up, and a press begun off the
    ''' pieces and released here raises nothing.
    ''' </summary>
    Private Sub triangle13_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle13_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle13_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle13_4.MouseDownEvent
        ' Trace across pieces: a left press here makes the flag True; a later middle press on
        ' triangle20_2 passes 4, fails the test and leaves it True; a left press on triangle35_6
        ' then assigns True again with no visible change.
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle13_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle13_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle13_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle13_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' A Handles clause may list several events separated by commas, so one body can serve several
    ''' pieces; here the clause names only triangle14_1's MouseDownEvent, which means deleting this
    ''' method unhooks exactly one piece and no other.
    ''' </summary>
    Private Sub triangle14_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle14_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle14_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle14_2.MouseDownEvent
        ' Because every handler writes the same constant, the state after a series of presses
        ' depends only on whether at least one was a left press: presses on triangle14_2 with
        ' buttons 2, 4, 1, 2 in that order end with the flag True, while 2, 4, 2 leave it
        ' unchanged.
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle14_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle14_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle14_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle14_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle14_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle14_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle14_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle14_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Group triangle15 repeats the triangle12 pattern: six handlers, suffixes _1 to _6, each bound
    ''' to the matching control and each with the same test, so adding or dropping one of them
    ''' affects only that piece.
    ''' </summary>
    Private Sub triangle15_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle15_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle15_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle15_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle15_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle15_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle15_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle15_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle15_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle15_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle15_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle15_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Nothing in the body depends on which control raised the event, so the Handles clause is the
    ''' only line that tells this handler apart from the ones for triangle15_6 or triangle16_2.
    ''' </summary>
    Private Sub triangle16_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle16_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle16_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle16_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle16_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle16_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle16_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle16_4.MouseDownEvent
        ' A value of 0 fails the test like any value other than 1, and the Sub returns with the
        ' flag unchanged.
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle16_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle16_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle16_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle16_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' The comparison runs before the assignment, so if e were Nothing, reading e.button would
    ''' throw and the flag would not be written at all.
    ''' </summary>
    Private Sub triangle17_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle17_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle17_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle17_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle17_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle17_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle17_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle17_4.MouseDownEvent
        ' Negative values fail the test too: -1 is not equal to 1, so only the exact value 1
        ' reaches the assignment.
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle17_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle17_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle17_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle17_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle18_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle18_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle18_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle18_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle18_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle18_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Deleting just the Handles clause would still compile, but the Sub would then never run on a
    ''' press of triangle18_4, since no line here calls it, and the flag would ignore that piece.
    ''' </summary>
    Private Sub triangle18_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle18_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle18_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle18_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle18_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle18_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Each call returns at once: the body has no loop, wait or further call, so a fast series of
    ''' presses is handled one press at a time with no backlog built up by these handlers.
    ''' </summary>
    Private Sub triangle19_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle19_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle19_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle19_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle19_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle19_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle19_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle19_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle19_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle19_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle19_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle19_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle20_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle20_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle20_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle20_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle20_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle20_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' No value is kept between calls apart from the flag itself, so a left press after a long run
    ''' of right presses sets the flag exactly as a first press would.
    ''' </summary>
    Private Sub triangle20_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle20_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle20_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle20_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle20_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle20_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' If code also attached this method to triangle21_1 with AddHandler, it would run twice per
    ''' press, once through Handles and once through AddHandler; both runs write the same True, so
    ''' the flag ends the same.
    ''' </summary>
    Private Sub triangle21_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle21_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle21_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle21_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle21_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle21_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle21_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle21_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle21_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle21_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle21_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle21_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle22_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle22_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle22_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle22_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' The flag is not tied to the pointer staying on the piece: moving off triangle22_3 after a
    ''' left press leaves it True, because these handlers run only at the moment of the press.
    ''' </summary>
    Private Sub triangle22_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle22_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle22_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle22_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle22_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle22_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle22_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle22_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle23_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle23_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle23_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle23_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle23_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle23_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' While the UI thread is busy with other work, presses wait in the message queue and these
    ''' handlers run only once it returns to processing messages, so the flag is never raised in the
    ''' middle of other code on that thread.
    ''' </summary>
    Private Sub triangle23_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle23_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle23_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle23_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle23_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle23_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle24_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle24_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle24_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle24_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle24_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle24_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle24_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle24_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle24_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle24_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle24_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle24_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' A press on the form's background, or on any control not named in these Handles clauses, runs
    ''' none of these handlers and leaves the flag as it was.
    ''' </summary>
    Private Sub triangle25_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle25_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle25_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle25_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle25_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle25_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle25_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle25_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle25_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle25_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle25_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle25_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle26_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle26_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle26_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle26_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle26_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle26_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle26_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle26_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle26_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle26_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle26_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle26_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Where a Sub sits in the source has no effect on when it runs; each runs only when its own
    ''' control raises the event, so moving this Sub elsewhere in the class changes nothing.
    ''' </summary>
    Private Sub triangle27_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle27_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle27_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle27_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle27_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle27_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle27_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle27_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle27_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle27_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle27_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle27_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle28_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle28_1.MouseDownEvent
        ' The flag carries no count: ten left presses on triangle28_1 and one left press both end
        ' as True, so the number of presses cannot be recovered from this field.
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle28_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle28_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle28_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle28_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle28_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle28_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle28_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle28_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle28_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle28_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' The argument type is written fully qualified, so no Imports line for AxTransPicture is
    ''' needed here, but the assembly that defines __TransPictureCtl_MouseDownEvent must be
    ''' referenced or none of these handlers compiles.
    ''' </summary>
    Private Sub triangle29_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle29_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle29_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle29_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle29_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle29_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle29_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle29_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle29_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle29_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle29_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle29_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle30_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle30_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle30_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle30_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle30_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle30_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle30_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle30_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle30_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle30_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle30_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle30_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle31_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle31_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle31_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle31_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle31_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle31_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle31_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle31_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle31_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle31_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle31_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle31_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle32_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle32_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle32_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle32_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle32_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle32_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle32_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle32_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle32_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle32_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle32_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle32_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Trace of order: right on triangle33_2, middle on triangle33_3, then left on triangle33_4
    ''' leaves the flag unchanged by the first two and True after the third; with the left press
    ''' first, it is True from the start and stays so.
    ''' </summary>
    Private Sub triangle33_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle33_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle33_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle33_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle33_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle33_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle33_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle33_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle33_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle33_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle33_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle33_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle34_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle34_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle34_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle34_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle34_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle34_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle34_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle34_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle34_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle34_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle34_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle34_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle35_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle35_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle35_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle35_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle35_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle35_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle35_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle35_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle35_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle35_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle35_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle35_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' If this Sub were given another piece's Handles clause by mistake, two handlers would answer
    ''' that piece and none would answer triangle36_1, so left presses here would no longer raise
    ''' the flag while the other piece still would.
    ''' </summary>
    Private Sub triangle36_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle36_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle36_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle36_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle36_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle36_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle36_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle36_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle36_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle36_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle36_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle36_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' These Subs are instance methods with no Shared modifier, so each seul instance wires its own
    ''' controls to its own copies of the handlers.
    ''' </summary>
    Private Sub triangle37_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle37_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle37_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle37_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle37_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle37_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle37_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle37_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle37_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle37_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle37_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle37_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' One press raises MouseDownEvent once; holding the left button down on triangle38_1 does not
    ''' repeat the event, so this handler runs once per press however long the button is held.
    ''' </summary>
    Private Sub triangle38_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle38_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle38_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle38_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle38_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle38_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle38_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle38_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle38_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle38_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle38_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle38_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' triangle39 is the last full group of six among these handlers; the next group, triangle40,
    ''' is shorter.
    ''' </summary>
    Private Sub triangle39_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle39_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' No handler reads the flag before writing it, so none of them can tell whether it was the
    ''' first to raise it.
    ''' </summary>
    Private Sub triangle39_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle39_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle39_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle39_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle39_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Among these handlers the triangle40 group has three members, _1 to _3, rather than six.
    ''' </summary>
    Private Sub triangle40_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle40_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Last handler here: counting from triangle11_4, there are 3 handlers for 11, 6 for each of 12
    ''' through 39 (28 × 6 = 168) and 3 for 40, 174 in all, each bound to exactly one control and
    ''' each with the same one-line body.
    ''' </summary>
    Private Sub triangle40_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_3.MouseDownEvent
        ' Like the other 173 bodies, this line writes only _mouseDown and only the value True, so
        ' that field is the single point where all 174 pieces meet.
        If e.button = 1 Then _mouseDown = True
    End Sub

End Class
