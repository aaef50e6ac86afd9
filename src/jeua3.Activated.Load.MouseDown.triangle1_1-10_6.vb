' Sets up and runs a round on this form, which appears to be a shape-matching game. On load it
' sizes a scoreboard strip around the base panel socle1. It then picks a random target piece,
' named "triangle" plus a number from 1 to 61, an underscore and a variant from 1 to 6, and places
' it disabled in the middle of the form. Next it draws five more piece numbers, distinct from the
' target and from each other, and lays them out in a row along the bottom. On activation calcula3
' runs once whenever the shared active flag is 1, and each triangle's MouseDownEvent handler only
' raises the shared _mouseDown flag on a left-button press.
Imports System.Threading.Thread

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every activation of the form. The calcula3 work is gated by the shared active flag
    ''' so it happens once per time some other code sets active to 1.
    ''' </summary>
    Private Sub jeua3_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Repaints the form synchronously before calcula3 runs, so the work starts from a fully
        ' drawn window.
        Me.Refresh()

        ' The flag is cleared before calcula3 is called, so an activation raised while calcula3 is
        ' running sees 0 and does not start it a second time.
        If active = 1 Then
            active = 0
            calcula3()

        End If

        ' jvr is hidden on every activation, whether or not calcula3 ran.
        jvr.Hide()

    End Sub


    Private Sub jeua3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Pumps pending window messages before the layout starts, so queued paint and input events
        ' are handled first.
        Application.DoEvents()
        ' The three heure fields start as the text "0" at each load.
        heure = "0"
        heure2 = "0"
        heure3 = "0"

        ' stopprogramme is cleared so that a stop request left over from a previous round does not
        ' carry into this one.
        stopprogramme = 0

        ' Panel1 reaches 100 pixels past every edge of the form: it is 200 wider and 200 taller,
        ' offset by -100. Sending it to the back lets the scoreboard controls draw over it.
        Panel1.Top = Me.Top - 100
        Panel1.Left = Me.Left - 100
        Panel1.Height = Me.Height + 200
        Panel1.Width = Me.Width + 200
        Panel1.SendToBack()

        ' socle1 is 15 pixels taller than triangle7_3 and 340 wide. It sits 110 pixels above the
        ' form's bottom and is centred horizontally; for a form 1024 wide, Left = 512 - 170 = 342.
        ' Every other scoreboard control below is positioned from socle1, so it must be laid out
        ' first.
        socle1.Height = Me.triangle7_3.Height + 15
        socle1.Width = 340
        socle1.Top = Me.Height - 110
        socle1.Left = Me.Width / 2 - socle1.Width / 2
        socle1.Visible = True

        ' The three timern boxes stack in the 80-pixel strip just left of socle1, each a third of
        ' its height. For a socle1 height of 100, 100 / 3 = 33.33 is rounded to 33 when stored in
        ' the integer Height, giving tops at +0, +33 and +66.
        timern1.Height = socle1.Height / 3
        timern1.Width = 80
        timern1.Left = socle1.Left - 80
        timern1.Top = socle1.Top

        timern2.Height = socle1.Height / 3
        timern2.Width = 80
        timern2.Left = socle1.Left - 80
        timern2.Top = socle1.Top + Me.timern2.Height

        timern3.Height = socle1.Height / 3
        timern3.Width = 80
        timern3.Left = socle1.Left - 80
        ' The third box is offset by two heights of timern2. This lines up only because all three
        ' heights come from the same socle1.Height / 3.
        timern3.Top = socle1.Top + 2 * Me.timern2.Height


        ' compteur takes half of socle1's height and sits in the lower half, because its Top adds
        ' its own height. Its Left is 100 pixels left of the timern strip.
        compteur.Height = socle1.Height / 2
        compteur.Width = 40
        compteur.Top = socle1.Top + compteur.Height
        compteur.Left = timern1.Left - 100
        ' compteur shows the value compteurtriangle holds on entry. The reset of compteurtriangle
        ' to 0 happens only at the end of this method, so the displayed value is the one carried
        ' in.
        compteur.Text = compteurtriangle


        ' signe fills the full height of socle1 in a 50-pixel column just past socle1's right
        ' edge. The name and score columns are placed from its right edge.
        signe.Height = socle1.Height
        signe.Width = 50
        signe.Top = socle1.Top
        signe.Left = socle1.Left + socle1.Width


        ' nom1 occupies the top half of the slot 140 pixels to the left of the timern strip.
        nom1.Top = socle1.Top
        nom1.Left = timern1.Left - 140
        nom1.Height = socle1.Height / 2
        nom1.Width = 140
        nom1.Visible = True


        ' nomscoreI to nomscoreIII form a 130-wide column of three rows right after signe. scoreI
        ' to scoreIII form a 60-wide column right after that. Every row is socle1.Height / 3 tall.
        nomscoreI.Top = socle1.Top
        nomscoreI.Left = signe.Left + signe.Width
        nomscoreI.Width = 130

        nomscoreI.Height = socle1.Height / 3

        nomscoreII.Top = nomscoreI.Top + nomscoreI.Height
        nomscoreII.Left = signe.Left + signe.Width
        nomscoreII.Width = 130

        nomscoreII.Height = socle1.Height / 3

        ' nomscoreIII is offset by nomscoreI's height, which matches nomscoreII's height because
        ' all rows share one height.
        nomscoreIII.Top = nomscoreII.Top + nomscoreI.Height
        nomscoreIII.Left = signe.Left + signe.Width
        nomscoreIII.Width = 130

        nomscoreIII.Height = socle1.Height / 3

        scoreI.Top = socle1.Top
        scoreI.Left = nomscoreI.Left + nomscoreI.Width
        scoreI.Width = 60
        scoreI.Height = socle1.Height / 3

        ' The score rows take their tops from the name rows, so each score sits beside its name.
        ' This holds only while the name and score rows keep equal heights.
        scoreII.Top = nomscoreI.Top + nomscoreII.Height
        scoreII.Left = nomscoreI.Left + nomscoreI.Width
        scoreII.Width = 60
        scoreII.Height = socle1.Height / 3

        scoreIII.Top = nomscoreII.Top + nomscoreII.Height
        scoreIII.Left = nomscoreI.Left + nomscoreI.Width
        scoreIII.Width = 60
        scoreIII.Height = socle1.Height / 3

        nomscoreI.Visible = True
        nomscoreII.Visible = True
        nomscoreIII.Visible = True

        scoreI.Visible = True
        scoreII.Visible = True
        scoreIII.Visible = True

        ' scorepc, scorenom and nomI to nomIII are all put at the same spot, 60 pixels left of
        ' nom1 and level with it. Their visibility is not changed here.
        scorepc.Top = nom1.Top
        scorepc.Left = nom1.Left - 60

        scorenom.Top = nom1.Top
        scorenom.Left = nom1.Left - 60

        nomI.Top = nom1.Top
        nomI.Left = scorenom.Left

        nomII.Top = nom1.Top

        nomII.Left = scorenom.Left

        nomIII.Top = nom1.Top

        nomIII.Left = scorenom.Left

        ' Confines the mouse pointer to the form's client area, converted to screen coordinates,
        ' so the pointer cannot leave the window while the round runs.
        Cursor.Clip = Me.RectangleToScreen(Me.ClientRectangle)
        ' Starts Timer1 only after the layout is done, so its ticks see the final positions.
        Timer1.Enabled = True

        ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so Int(61 *
        ' Rnd() + 1) gives 1 to 61 and Int(6 * Rnd() + 1) gives 1 to 6. For example, Rnd = 0.5
        ' gives Int(31.5) = 31.
        Randomize()
        myvalue = Int((61 * Rnd()) + 1)
        myvalue2 = Int((6 * Rnd()) + 1)


        ' Builds the target's control name, such as "triangle31_4", from the piece number and a
        ' random variant.
        concat = "triangle" & myvalue & "_" & myvalue2

        ' Only direct children of Panel1 are searched, and the name must match exactly. If no
        ' control has that name, nothing is placed.
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then
                ' The target's bottom edge sits on the form's vertical midline, and it is centred
                ' horizontally. Disabling it leaves it visible while it does not respond to input.
                ctrl.Top = Me.Height / 2 - ctrl.Height
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2
                ctrl.Visible = True
                ctrl.Enabled = False

            End If
        Next

        Randomize()
        ' The first row piece is redrawn until it differs from the target number, so the target's
        ' piece number never appears in the row.
        myvalue3 = Int((61 * Rnd()) + 1)

        While (myvalue3 = myvalue)
            myvalue3 = Int((61 * Rnd()) + 1)
        End While


        ' Only variant 1 of each row piece is made visible and brought above Panel1 and the other
        ' controls.
        concat = "triangle" & myvalue3 & "_" & "1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then
                ' Row pieces sit 105 pixels above the form's bottom, which is 5 pixels below
                ' socle1's top. This slot is 130 pixels left of centre; for a form 1024 wide and a
                ' piece 60 wide, Left = 512 - 30 - 130 = 352.
                ctrl.Top = Me.Height - 105
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 130
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        ' Variants 2 to 6 of the same piece are moved onto the same spot as variant 1. Their
        ' visibility and stacking order are left unchanged.
        For i = 2 To 6

            concat2 = "triangle" & myvalue3 & "_" & i

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat2 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 130
                End If
            Next
        Next

        Randomize()
        myvalue4 = Int((61 * Rnd()) + 1)

        ' Each further pick is redrawn until it differs from the target and from every earlier
        ' pick. With 61 numbers and at most five excluded, each loop ends once a free number comes
        ' up.
        While (myvalue4 = myvalue Or myvalue4 = myvalue3)

            myvalue4 = Int((61 * Rnd()) + 1)
        End While

        concat3 = "triangle" & myvalue4 & "_" & "1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat3 Then
                ctrl.Top = Me.Height - 105
                ' The slots step by 65 pixels: -130, -65, 0, +65 and +130 from centre, giving five
                ' evenly spaced pieces.
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 65
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        For i = 2 To 6

            concat4 = "triangle" & myvalue4 & "_" & i

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat4 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 - 65
                End If
            Next
        Next

        Randomize()
        myvalue5 = Int((61 * Rnd()) + 1)

        While (myvalue5 = myvalue Or myvalue5 = myvalue3 Or myvalue5 = myvalue4)

            myvalue5 = Int((61 * Rnd()) + 1)
        End While


        concat5 = "triangle" & myvalue5 & "_" & "1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat5 Then
                ctrl.Top = Me.Height - 105
                ' The third pick takes the centre slot, directly under the target's column.
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next
        For i = 2 To 6

            concat6 = "triangle" & myvalue5 & "_" & i

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat6 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2
                End If
            Next
        Next

        Randomize()
        myvalue6 = Int((61 * Rnd()) + 1)

        ' The fourth pick must avoid four numbers: the target and the three earlier picks.
        While (myvalue6 = myvalue Or myvalue6 = myvalue3 Or myvalue6 = myvalue4 Or myvalue6 = myvalue5)

            myvalue6 = Int((61 * Rnd()) + 1)
        End While


        concat7 = "triangle" & myvalue6 & "_" & "1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat7 Then
                ctrl.Top = Me.Height - 105
                ' The fourth pick goes 65 pixels right of centre.
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 65
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        For i = 2 To 6

            concat8 = "triangle" & myvalue6 & "_" & i

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat8 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 65

                End If
            Next
        Next

        Randomize()
        myvalue7 = Int((61 * Rnd()) + 1)

        ' The last pick excludes the target and all four earlier picks, so the five row numbers
        ' are pairwise distinct.
        While (myvalue7 = myvalue Or myvalue7 = myvalue3 Or myvalue7 = myvalue4 Or myvalue7 = myvalue5 Or myvalue7 = myvalue6)

            myvalue7 = Int((61 * Rnd()) + 1)
        End While


        concat9 = "triangle" & myvalue7 & "_" & "1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat9 Then
                ctrl.Top = Me.Height - 105
                ' The fifth pick goes in the rightmost slot, 130 pixels right of centre.
                ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 130
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        ' As for the other row pieces, variants 2 to 6 share the slot of variant 1.
        For i = 2 To 6

            concat10 = "triangle" & myvalue7 & "_" & i

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat10 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = Me.Width / 2 - ctrl.Width / 2 + 130
                End If
            Next
        Next

        ' compteurtriangle is reset only after the board is built, and couleurfenetre is set to 1
        ' at each load.
        compteurtriangle = 0
        couleurfenetre = 1


    End Sub

    ''' <summary>
    ''' e.button follows the ActiveX mouse-button convention, in which 1 is the left button. Right
    ''' and middle presses leave _mouseDown unchanged. The flag is only set here, never cleared, and
    ''' it does not record which piece was pressed.
    ''' </summary>
    Private Sub triangle1_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True

        End If

    End Sub

    ''' <summary>
    ''' The same rule is repeated for each triangle control: one handler per control, each bound
    ''' with Handles to that control's own MouseDownEvent.
    ''' </summary>
    Private Sub triangle1_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle1_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub


    Private Sub triangle1_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle1_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub


    Private Sub triangle1_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' The second piece number's six variants share the left-button rule. Because sender is
    ''' ignored, any of them raises the same single _mouseDown flag.
    ''' </summary>
    Private Sub triangle2_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle2_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle2_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle2_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle2_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle2_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub


    Private Sub triangle3_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle3_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle3_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle3_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle3_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle3_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' A press on any variant of piece 4 has the same effect as a press on any other piece.
    ''' </summary>
    Private Sub triangle4_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle4_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle4_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle4_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle4_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle4_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle5_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle5_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle5_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle5_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle5_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle5_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle6_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle6_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle6_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle6_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle6_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle6_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Among the pieces of number 7, triangle7_3 also sets socle1's height in Load, but its press
    ''' handler treats it like every other piece.
    ''' </summary>
    Private Sub triangle7_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle7_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle7_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle7_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle7_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle7_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle8_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle8_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle8_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle8_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle8_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle8_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle9_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle9_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle9_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle9_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle9_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle9_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' Piece number 10's handlers follow the same rule. Load can pick numbers up to 61, but the
    ''' press handlers in this class are declared only for numbers 1 to 10.
    ''' </summary>
    Private Sub triangle10_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle10_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle10_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    Private Sub triangle10_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle10_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub
    ''' <summary>
    ''' Like every handler in this class, this one changes only _mouseDown; layout and counters are
    ''' handled elsewhere.
    ''' </summary>
    Private Sub triangle10_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub


End Class
