' Runs one round of a picture-matching screen built from controls inside Panel1 whose names take
' the form "triangle<N>_<M>". The Load handler resets round state and lays out a strip of labels
' along the bottom, working outward from socle1 so that each position is derived from one already
' set. It then picks a random target control, centres it and disables it, and picks five more
' distinct N values whose "_1" pictures are shown in a row of five slots. The Activated handler
' runs calculseul once each time the active flag is raised. Every MouseDownEvent handler only sets
' the shared _mouseDown field when the left button is pressed.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container that Load searches by control name, both for the target picture and for the five
    ''' candidate stacks; controls not inside Panel1 are never found by those loops.
    ''' </summary>
    Public WithEvents Panel1 As System.Windows.Forms.Panel

    ''' <summary>
    ''' Repaints the form on every activation and calls calculseul only when active is 1.
    ''' </summary>
    Public Sub seul_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Refresh()
        ' active is cleared before calculseul runs, so the calculation runs once per time the flag
        ' is set, and later activations skip it until active is set to 1 again.
        If active = 1 Then
            active = 0
            calculseul()
        End If
        ' r.Hide() runs on every activation, whether or not calculseul was called.
        r.Hide()
    End Sub

    ''' <summary>
    ''' The order of steps matters: the round counters are reset first, then socle1 is placed, then
    ''' every label is positioned relative to socle1 or to a label placed before it, and the random
    ''' pictures are placed last.
    ''' </summary>
    Public Sub ALVATRA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Processes pending window messages before any sizes are read or layout is set.
        Application.DoEvents()
        ' Per-round state: heure restarts at "0", the decompte label starts at "9", and
        ' stopprogramme is cleared.
        heure = "0"
        decompte.Text = "9"
        stopprogramme = 0

        ' Panel1 overhangs the form by 100 px on each side; for an 800x600 form it becomes
        ' 1000x800, with Top and Left set 100 less than the form's own Top and Left.
        Panel1.Top = Me.Top - 100
        Panel1.Left = Me.Left - 100
        Panel1.Height = Me.Height + 200
        Panel1.Width = Me.Width + 200

        ' Sent to the back so that the labels laid out below are drawn on top of it.
        Panel1.SendToBack()

        ' socle1 is the anchor of the bottom strip: 15 px taller than triangle7_3, 340 wide, 110
        ' px above the form's bottom edge, and centred. For a form 800 wide, Left = 400 - 170 =
        ' 230. Results of "/" are Doubles rounded half-to-even when assigned to the Integer
        ' properties.
        socle1.Height = triangle7_3.Height + 15
        socle1.Width = 340
        socle1.Top = Me.Height - 110
        socle1.Left = Me.Width / 2 - socle1.Width / 2
        socle1.Visible = True
        ' signe sits immediately right of socle1 at the same height, 50 px wide.
        signe.Height = socle1.Height
        signe.Width = 50
        signe.Top = socle1.Top
        signe.Left = socle1.Left + socle1.Width
        ' nomscore (bottom half) and pcscore (top half) share a 130-wide column right of signe,
        ' each half the height of socle1. If socle1 is 80 high, pcscore's Top = socle1.Top and
        ' nomscore's Top = socle1.Top + 40.
        nomscore.Left = signe.Left + signe.Width
        nomscore.Width = 130
        nomscore.Height = socle1.Height / 2
        nomscore.Top = socle1.Top + socle1.Height - nomscore.Height
        pcscore.Height = socle1.Height / 2
        pcscore.Top = socle1.Top + socle1.Height - 2 * pcscore.Height
        pcscore.Left = signe.Left + signe.Width
        pcscore.Width = 130
        ' nomscore2 and pcscore2 form a second column, 60 wide, immediately right of nomscore,
        ' split into the same two halves.
        nomscore2.Height = socle1.Height / 2
        nomscore2.Top = socle1.Top + socle1.Height - nomscore2.Height
        nomscore2.Left = nomscore.Left + nomscore.Width
        nomscore2.Width = 60
        pcscore2.Height = socle1.Height / 2
        pcscore2.Top = socle1.Top + socle1.Height - 2 * pcscore2.Height
        pcscore2.Left = nomscore.Left + nomscore.Width
        pcscore2.Width = 60
        nomscore.Visible = True
        nomscore2.Visible = True
        pcscore.Visible = True
        pcscore2.Visible = True
        ' scorenom and scorepc are aligned to nom1's Top and Left as they stand before nom1 is
        ' moved further down, so they follow nom1's previous position rather than the one assigned
        ' below.
        scorenom.Top = nom1.Top
        scorenom.Left = nom1.Left - scorenom.Width
        scorepc.Top = scorenom.Top
        scorepc.Left = scorenom.Left

        ' timern2 takes compteur's height before compteur is resized below. It is 80 wide and ends
        ' exactly at socle1's left edge.
        timern2.Height = compteur.Height
        timern2.Width = 80
        timern2.Left = socle1.Left - 80
        timern2.Top = socle1.Top
        ' nom1 fills the top half of the strip, 150 wide, directly left of timern2, and shows the
        ' text held in nom11.
        nom1.Top = socle1.Top
        nom1.Left = timern2.Left - 150
        nom1.Height = socle1.Height / 2
        nom1.Width = 150
        nom1.Visible = True
        nom1.Text = nom11.Text

        nom11.Top = nom1.Top
        nom11.Left = scorenom.Left

        ' compteur takes the bottom half, 40 wide, starting 100 px left of timern2, so it sits
        ' under the right part of nom1.
        compteur.Height = socle1.Height / 2
        compteur.Width = 40
        compteur.Top = socle1.Top + compteur.Height
        compteur.Left = timern2.Left - 100
        ' Shows compteurtriangle as it stands now; the value is reset to 0 only at the end of this
        ' handler, so this label shows the value from before the reset.
        compteur.Text = compteurtriangle

        ' decompte sits on the same row as compteur with a 20 px gap and the same width.
        decompte.Top = socle1.Top + compteur.Height
        decompte.Height = socle1.Height / 2
        decompte.Width = compteur.Width
        decompte.Left = compteur.Left + compteur.Width + 20
        ' cherche covers exactly nom1's rectangle but starts hidden.
        cherche.Top = socle1.Top
        cherche.Left = nom1.Left
        cherche.Height = nom1.Height
        cherche.Width = nom1.Width
        cherche.Visible = False
        valide.Text = "1"

        valide.Top = cherche.Top

        ' Confines the mouse pointer to the form's client area, converted to screen coordinates,
        ' until the clip is changed again.
        Cursor.Clip = RectangleToScreen(ClientRectangle)
        Timer2.Enabled = True
        compteurtr1.Top = cherche.Top
        compteurtr1.Left = Me.Left
        ' Randomize seeds Rnd from the system timer. Int(61 * Rnd() + 1) yields 1..61 and Int(6 *
        ' Rnd() + 1) yields 1..6, because Rnd is in [0, 1). For example, Rnd = 0.5 gives Int(31.5)
        ' = 31.
        Randomize()
        myvalue = Int((61 * Rnd()) + 1)
        myvalue2 = Int((6 * Rnd()) + 1)
        ' Target name, for example "triangle31_4" for myvalue 31 and myvalue2 4.
        concat = "triangle" & CStr(myvalue) & "_" & CStr(myvalue2)
        ' Linear scan by name. If no control in Panel1 has this name, nothing is shown. A match
        ' has its bottom edge placed on the form's vertical centre, is centred horizontally, and
        ' is disabled so it cannot be pressed.
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then
                ctrl.Top = Me.Height / 2 - ctrl.Height
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2
                ctrl.Visible = True
                ctrl.Enabled = False
            End If
        Next ctrl
        ' First candidate, placed in the leftmost of the five slots.
        Randomize()
        myvalue3 = Int((61 * Rnd()) + 1)
        ' Rejection loop: redraws until the N value differs from the target's, so the target's
        ' family of pictures is never used as a candidate.
        Do While myvalue3 = myvalue
            myvalue3 = Int((61 * Rnd()) + 1)
        Loop
        ' Only the "_1" picture of the chosen N is made visible and brought to the front.
        concat = "triangle" & CStr(myvalue3) & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then
                ' Every slot uses Top = form height - 105. The slot offsets from centre are -130,
                ' -65, 0, +65 and +130.
                ctrl.Top = Me.Height - 105
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 130
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next ctrl
        ' The other five pictures of the same N (_2 to _6) are moved onto the same slot, but their
        ' Visible state is left unchanged.
        For i = 2 To 6
            concat2 = "triangle" & CStr(myvalue3) & "_" & CStr(i)
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat2 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 130
                End If
            Next ctrl

        Next

        ' Second candidate, in slot offset -65.
        Randomize()
        myvalue4 = Int((61 * Rnd()) + 1)
        ' VB's Or does not short-circuit, so every comparison is evaluated. The loop repeats until
        ' myvalue4 differs from the target and from the first candidate.
        Do While myvalue4 = myvalue Or myvalue4 = myvalue3
            myvalue4 = Int((61 * Rnd()) + 1)
        Loop
        concat3 = "triangle" & CStr(myvalue4) & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat3 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 65
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next ctrl
        For i = 2 To 6
            concat4 = "triangle" & CStr(myvalue4) & "_" & CStr(i)
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat4 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 65
                End If
            Next ctrl

        Next

        ' Third candidate, in the centre slot (offset 0).
        Randomize()
        myvalue5 = Int((61 * Rnd()) + 1)
        ' Excluding the target and both earlier candidates keeps every slot showing a different N.
        Do While myvalue5 = myvalue Or myvalue5 = myvalue3 Or myvalue5 = myvalue4
            myvalue5 = Int((61 * Rnd()) + 1)
        Loop
        concat5 = "triangle" & CStr(myvalue5) & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat5 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next ctrl
        For i = 2 To 6
            concat6 = "triangle" & CStr(myvalue5) & "_" & CStr(i)
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat6 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2
                End If
            Next ctrl

        Next

        ' Fourth candidate, in slot offset +65.
        Randomize()
        myvalue6 = Int((61 * Rnd()) + 1)
        Do While myvalue6 = myvalue Or myvalue6 = myvalue3 Or myvalue6 = myvalue4 Or myvalue6 = myvalue5
            myvalue6 = Int((61 * Rnd()) + 1)
        Loop
        concat7 = "triangle" & CStr(myvalue6) & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat7 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 65
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next ctrl
        For i = 2 To 6
            concat8 = "triangle" & CStr(myvalue6) & "_" & CStr(i)
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat8 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 65
                End If
            Next ctrl

        Next

        ' Fifth candidate, in slot offset +130. With a form 800 wide and controls 60 wide, the
        ' five slots' Left values are 240, 305, 370, 435 and 500.
        Randomize()
        myvalue7 = Int((61 * Rnd()) + 1)
        ' Excludes the target and all four earlier candidates, so the round uses six distinct N
        ' values from 1..61.
        Do While myvalue7 = myvalue Or myvalue7 = myvalue3 Or myvalue7 = myvalue4 Or myvalue7 = myvalue5 Or myvalue7 = myvalue6
            myvalue7 = Int((61 * Rnd()) + 1)
        Loop
        concat9 = "triangle" & CStr(myvalue7) & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat9 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 130
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next ctrl
        For i = 2 To 6
            concat10 = "triangle" & CStr(myvalue7) & "_" & CStr(i)
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat10 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 130
                End If
            Next ctrl

        Next
        ' Resets the counter for the new round after its old value has already been copied into
        ' compteur.Text.
        compteurtriangle = 0
        couleurfenetre = 1
    End Sub


    ''' <summary>
    ''' Each handler below follows the same rule: button value 1 (the left button in ActiveX mouse
    ''' events) sets the shared _mouseDown field to True, and any other button is ignored. None of
    ''' them clears the flag or reads which control was pressed.
    ''' </summary>
    Private Sub triangle1_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle1_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle1_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle1_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle1_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle1_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle2_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle2_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle2_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle2_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle2_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle2_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle3_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle3_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle3_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle3_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle3_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle3_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle4_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle4_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle4_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle4_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle4_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle4_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle5_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle5_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle5_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle5_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle5_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle5_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle6_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle6_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle6_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle6_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle6_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle6_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle7_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle7_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' triangle7_3 is also the height reference for socle1 in Load, so resizing it changes the
    ''' height of the whole bottom strip.
    ''' </summary>
    Private Sub triangle7_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle7_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle7_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle7_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle8_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle8_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle8_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle8_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle8_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle8_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle9_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle9_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle9_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle9_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle9_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle9_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle10_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle10_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle10_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle10_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_4.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle10_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_5.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle10_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_6.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    ''' <summary>
    ''' Load draws N from 1 to 61, so these controls can be chosen as the target or as a candidate.
    ''' If one becomes the target, Load sets its Enabled property to False.
    ''' </summary>
    Private Sub triangle11_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_1.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle11_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_2.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

    Private Sub triangle11_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_3.MouseDownEvent
        If e.button = 1 Then _mouseDown = True
    End Sub

End Class
