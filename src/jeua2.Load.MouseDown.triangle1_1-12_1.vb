' Sets up a triangle board when the form loads and records left-button presses on the triangle
' picture controls. The load handler resets a few fields and lays out a base strip (socle1) along
' the bottom of the form. It places timer, counter, name and score labels around that strip,
' confines the cursor to the form and starts Timer1. It then draws random group numbers from 1 to
' 61: one triangle goes to the centre of the screen and five further groups, all distinct from
' each other and from the centre one, go in a row of five slots over the base. The MouseDown
' handlers share the single flag _mouseDown, which they only ever set to True; nothing in this
' file clears it.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Layout depends on values that must already exist when the form loads: triangle7_3's height
    ''' sizes the base, nom11.Text fills nom1 and compteurtriangle fills the counter label. Each
    ''' label is positioned from the one placed before it, so the order of the blocks below matters.
    ''' </summary>
    Public Sub ALVATRA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Processes pending window messages before the fields are reset and the layout is
        ' computed.
        System.Windows.Forms.Application.DoEvents()
        ' Resets the load-time state: heure and heure2 become the string "0" and stopprogramme
        ' becomes 0.
        heure = "0"
        heure2 = "0"
        stopprogramme = 0


        ' Panel1 is offset 100 px up and left from Me.Top/Me.Left and made 200 px larger in each
        ' dimension. SendToBack keeps the base and labels drawn over it. The triangle loops below
        ' search Panel1.Controls, so the triangles are children of this panel.
        Panel1.Top = Me.Top - 100
        Panel1.Left = Me.Left - 100
        Panel1.Height = Me.Height + 200
        Panel1.Width = Me.Width + 200
        Panel1.SendToBack()


        ' The base is 15 px taller than triangle7_3, 340 px wide, 110 px above the form's bottom
        ' and centred horizontally. Example: with Me.Width = 800, Left = 400 - 170 = 230. The "/"
        ' divisions yield Doubles that are converted to Integer on assignment, with halves rounded
        ' to even.
        socle1.Height = triangle7_3.Height + 15
        socle1.Width = 340
        socle1.Top = Me.Height - 110
        socle1.Left = (Me.Width / 2) - (socle1.Width / 2)
        socle1.Visible = True


        ' timern1 fills the top half of a column 80 px wide that ends exactly at the base's left
        ' edge (230 - 80 = 150 in the 800 px example).
        timern1.Height = socle1.Height / 2
        timern1.Width = 80
        timern1.Left = socle1.Left - 80
        timern1.Top = socle1.Top


        ' The counter sits in the lower half, 100 px further left than timer column (150 - 100 =
        ' 50 in the example). Its text is taken here, before compteurtriangle is reset to 0 at the
        ' end of this handler, so it shows the value held at load time.
        compteur.Height = socle1.Height / 2
        compteur.Width = 70
        compteur.Top = socle1.Top + compteur.Height
        compteur.Left = timern1.Left - 100
        compteur.Text = compteurtriangle


        ' timern3 shares timern1's column and sits just below it, since its Top adds timern1's
        ' height.
        timern3.Height = socle1.Height / 2
        timern3.Width = 80
        timern3.Left = socle1.Left - 80
        timern3.Top = socle1.Top + timern1.Height

        ' signe spans the full height of the base, directly to its right (230 + 340 = 570 in the
        ' example).
        signe.Height = socle1.Height
        signe.Width = 50
        signe.Top = socle1.Top
        signe.Left = socle1.Left + socle1.Width


        ' nom1 is placed 140 px left of the timer column (150 - 140 = 10 in the example) and shows
        ' nom11's text; nom11 is then moved onto the same spot.
        nom1.Top = socle1.Top
        nom1.Left = timern1.Left - 140
        nom1.Height = socle1.Height / 2
        nom1.Width = 140
        nom1.Visible = True
        nom1.Text = nom11.Text


        ' The score labels form a two-row grid right of signe: upper row aligned with timern1,
        ' lower row with timern3. Each cell is half the counter's height, a quarter of the base's.
        ' In the example, the first column starts at 570 + 50 = 620 and the second at 620 + 130 =
        ' 750.
        nomscore.Top = timern1.Top
        nomscore.Left = signe.Left + signe.Width
        nomscore.Width = 130
        nomscore.Height = compteur.Height / 2

        pcscore.Top = timern3.Top
        pcscore.Left = signe.Left + signe.Width
        pcscore.Width = 130
        pcscore.Height = compteur.Height / 2

        nomscore2.Top = timern1.Top
        nomscore2.Left = nomscore.Left + nomscore.Width
        nomscore2.Width = 60
        nomscore2.Height = compteur.Height / 2

        pcscore2.Top = timern3.Top
        pcscore2.Left = nomscore.Left + nomscore.Width
        pcscore2.Width = 60
        pcscore2.Height = compteur.Height / 2

        nomscore.Visible = True
        nomscore2.Visible = True
        pcscore.Visible = True
        pcscore2.Visible = True

        ' scorenom is placed immediately left of nom1 using its own existing width, and scorepc is
        ' given the same Top and Left, so the two overlap exactly.
        scorenom.Top = nom1.Top
        scorenom.Left = nom1.Left - scorenom.Width
        nom11.Top = nom1.Top
        nom11.Left = nom1.Left
        nom11.Width = 100

        scorepc.Top = scorenom.Top
        scorepc.Left = scorenom.Left

        ' Converts the client area to screen coordinates and clips the mouse pointer to it. The
        ' rectangle is computed once here, so it reflects the form's position at load time.
        Cursor.Clip = RectangleToScreen(ClientRectangle)
        ' Timer1 starts only after every label has its position.
        Timer1.Enabled = True


        'permet de placer  aléatoirement un triangle au centre de l'écran
        Randomize()
        ' Rnd returns a value in [0, 1), so 61 * Rnd() + 1 lies in [1, 62) and Int yields 1 to 61;
        ' myvalue2 likewise yields 1 to 6. Example: Rnd = 0.5 gives Int(31.5) = 31, and the name
        ' becomes "triangle31_" plus the member number.
        myvalue = Int((61 * Rnd()) + 1)
        myvalue2 = Int((6 * Rnd()) + 1)
        concat = "triangle" & myvalue & "_" & myvalue2
        ' Every control in Panel1 is compared by name; if none matches, nothing is shown. Top is
        ' half the form height minus the full control height, so the triangle's bottom edge sits
        ' on the form's vertical midline.
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then

                ctrl.Top = (Me.Height / 2) - (ctrl.Height)
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2)
                ctrl.Visible = True
                ' The centre triangle is shown but disabled, so it does not take user input like
                ' the row triangles.
                ctrl.Enabled = False


            End If
        Next

        'permet de placer  aléatoirement un des 6 triangles à droite du lot 1 
        Randomize()
        ' The draw is repeated until it differs from the centre group, so the first row slot never
        ' uses the centre triangle's group. That group's _1 member is shown and brought to front
        ' in the leftmost slot, 130 px left of centre.
        myvalue3 = Int((61 * Rnd()) + 1)
        Do While (myvalue3 = myvalue)
            myvalue3 = Int((61 * Rnd()) + 1)
        Loop
        concat = "triangle" & myvalue3 & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then

                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 130
                ctrl.Visible = True
                ctrl.BringToFront()


            End If
        Next

        ' Members _2 to _6 of the same group receive the same slot position, but their Visible
        ' setting is left as it was.
        For i = 2 To 6
            concat2 = "triangle" & myvalue3 & "_" & i
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat2 Then

                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 130


                End If
            Next
        Next


        'permet de placer  aléatoirement un triangle du lot 2 du premier niveau (big)
        Randomize()
        ' Redraws until the number differs from both earlier picks. The result fills the second
        ' slot, 65 px left of centre, so neighbouring slots are 65 px apart.
        myvalue4 = Int((61 * Rnd()) + 1)
        Do While myvalue4 = myvalue Or myvalue4 = myvalue3
            myvalue4 = Int((61 * Rnd()) + 1)
        Loop
        concat3 = "triangle" & myvalue4 & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat3 Then

                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 65
                ctrl.Visible = True
                ctrl.BringToFront()


            End If
        Next

        For i = 2 To 6
            concat4 = "triangle" & myvalue4 & "_" & i
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat4 Then

                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 65


                End If
            Next
        Next


        'permet de placer  aléatoirement un triangle lot 3
        Randomize()
        ' Excludes the three earlier picks and fills the middle slot. Its Left centres the control
        ' exactly: with Me.Width = 800 and a 60 px control, Left = 400 - 30 = 370.
        myvalue5 = Int((61 * Rnd()) + 1)
        Do While (myvalue5 = myvalue Or myvalue5 = myvalue3 Or myvalue5 = myvalue4)
            myvalue5 = Int((61 * Rnd()) + 1)
        Loop
        concat5 = "triangle" & myvalue5 & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat5 Then

                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2)
                ctrl.Visible = True
                ctrl.BringToFront()


            End If
        Next

        For i = 2 To 6
            concat6 = "triangle" & myvalue5 & "_" & i
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat6 Then

                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2)


                End If
            Next
        Next


        'permet de placer  aléatoirement un des 6 triangles à droite du lot3 
        Randomize()
        ' Excludes four earlier picks and fills the slot 65 px right of centre, mirroring the
        ' second slot.
        myvalue6 = Int((61 * Rnd()) + 1)
        Do While myvalue6 = myvalue Or myvalue6 = myvalue3 Or myvalue6 = myvalue4 Or myvalue6 = myvalue5
            myvalue6 = Int((61 * Rnd()) + 1)
        Loop
        concat7 = "triangle" & myvalue6 & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat7 Then

                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 65
                ctrl.Visible = True
                ctrl.BringToFront()


            End If
        Next

        For i = 2 To 6
            concat8 = "triangle" & myvalue6 & "_" & i
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat8 Then

                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 65


                End If
            Next
        Next


        'permet de placer  aléatoirement un  triangle lot 4
        Randomize()
        ' Excludes all five earlier picks. With 61 candidates and at most five excluded, each
        ' redraw succeeds with probability of at least 56 in 61, so these loops end after few
        ' draws. This group fills the rightmost slot, 130 px right of centre (Left = 500 for the
        ' 60 px example).
        myvalue7 = Int((61 * Rnd()) + 1)
        Do While myvalue7 = myvalue Or myvalue7 = myvalue3 Or myvalue7 = myvalue4 Or myvalue7 = myvalue5 Or myvalue7 = myvalue6
            myvalue7 = Int((61 * Rnd()) + 1)
        Loop
        concat9 = "triangle" & myvalue7 & "_1"
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat9 Then

                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 130
                ctrl.Visible = True
                ctrl.BringToFront()


            End If
        Next

        For i = 2 To 6
            concat10 = "triangle" & myvalue7 & "_" & i
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat10 Then

                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 130


                End If
            Next
        Next

        ' The triangle counter restarts at 0 once the board has been dealt.
        compteurtriangle = 0


    End Sub

    ''' <summary>
    ''' The ActiveX event reports buttons as flags, and 1 is the left button. Right or middle
    ''' presses leave the flag untouched, and the handler does not record which triangle was
    ''' pressed.
    ''' </summary>
    Private Sub triangle1_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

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
    ''' Group 2 repeats the same pattern. Each handler differs only in its Handles clause, so any
    ''' change to the press rule must be applied to every handler.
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

    ''' <summary>
    ''' triangle7_3 is also the control whose height sizes the base in the load handler. Its press
    ''' handling is the same as all the others.
    ''' </summary>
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

    Private Sub triangle10_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle10_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle11_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle11_2_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_2.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle11_3_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_3.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub


    Private Sub triangle11_4_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_4.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle11_5_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_5.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle11_6_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle11_6.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub

    ''' <summary>
    ''' triangle12_1 is the last control wired in this file, and it sets the same shared flag as
    ''' every other triangle.
    ''' </summary>
    Private Sub triangle12_1_MouseDownEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle12_1.MouseDownEvent
        If e.button = 1 Then
            _mouseDown = True
        End If
    End Sub


End Class
