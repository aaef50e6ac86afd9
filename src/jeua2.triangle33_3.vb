' Handles the mouse release of one draggable triangle tile on a puzzle board and decides whether
' the drop is a valid placement. A right release swaps the tile for triangle33_4. Otherwise the
' handler tries, in order, to snap the tile to the right of a placed tile, to its left, or on top
' of it. Each try looks up edge colours through couleur_triangle and edge numbers through
' chiffrage, passing names and results through Module2 fields, and any colour mismatch sends the
' tile back to triangle33_2's position and leaves. After a snap, neighbours beside and below the
' new spot are checked and overlap is refused; then a calculseul window opens with one arithmetic
' row per matched edge, following Module2.operation. All loop counters, flags and looked-up values
' live in Module2, so this handler shares that state with the rest of the program and overwrites
' it.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle33_3, with e.button giving the button: 2 for right
    ''' and 1 for left. Every rejected placement below ends with the tile at triangle33_2's Top and
    ''' Left, and the handler leaves at that point.
    ''' </summary>
    Private Sub triangle33_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_3.MouseUpEvent
        ' A right click swaps this tile for triangle33_4. The placement logic below does not run for
        ' triangle33_3 after a right release.
        If (e.button = 2) Then
            ' BringToFront raises triangle33_4 above the other controls in the panel, so the tile
            ' that replaces this one is not covered by its neighbours.
            triangle33_3.Visible = False
            triangle33_4.Visible = True
            triangle33_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of any other button still reaches the
        ' placement logic below, with _mouseDown unchanged.
        If (e.button = 1) Then _mouseDown = False

        ' Every attempt flag starts at 0 on each release. trg1, trg2 and trg3 mark a snap to the
        ' right of, to the left of, or on top of a placed tile. The trd and trh flags with the
        ' same digit mark a matching neighbour beside or below that spot. Together they decide
        ' which later attempts run and which rows of the calculseul window are filled.
        Module2.trg1 = 0
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0
        ' These are the fixed numbers of this tile's own edges: 9 for the g and d sides and 6 for
        ' the b side. Each one is paired with a neighbour's number as the other operand in the
        ' window built below.
        Module2.chiffre1g = 9
        Module2.chiffre1d = 9
        Module2.chiffre1b = 6

        ' First attempt: place the tile to the right of a placed tile. The two loops build the
        ' names triangle1_2 through triangle61_6 with even suffixes only, which makes 183 names.
        ' Each name is compared against every control in Panel1. Odd-suffix names, triangle33_3
        ' among them, are never candidates in this scan.
        For Module2.a = 1 To 61
            For Module2.b = 2 To 6 Step 2
                Module2.triangle = "triangle" & Module2.a & "_" & Module2.b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = Module2.triangle Then

                        ' A candidate anchor must be disabled, which is how placed tiles are
                        ' marked: this tile sets Enabled to False when it snaps. Its Top must also
                        ' be less than socle1.Top minus one tile height, taken from
                        ' triangle1_1.Height.
                        If ((ctrl.Enabled = False) _
                                And (ctrl.Top) < (socle1.Top) - (triangle1_1.Height)) Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 yields 12_4 and couleur1 becomes coul12_4d, naming that
                            ' tile's d side. couleur_triangle takes no arguments and the colour is
                            ' tested right after it, so couleur1 has to be set before the call.
                            Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window allows the tile's Top to differ from the anchor's by
                            ' up to 10 either way, and its Left to differ from the anchor's Left
                            ' plus 30 by up to 10. Example: an anchor at Left 100, Top 200 and a
                            ' release at Left 137, Top 195 give offsets 7 and -5, so the tile
                            ' snaps to Left 130, Top 200.
                            If ((triangle33_3.Top) - (ctrl.Top) <= 10 _
                                    And (triangle33_3.Top) - (ctrl.Top) >= -10 _
                                    And (triangle33_3.Left) - (ctrl.Left + 30) <= 10 _
                                    And (triangle33_3.Left) - (ctrl.Left + 30) >= -10) Then

                                ' Colour 2 or 4 on the anchor's d side accepts the snap. Any other
                                ' value puts the tile back on triangle33_2's position and leaves
                                ' the handler, so no window opens and the counter does not change.
                                If couleur = 2 Or Module2.couleur = 4 Then
                                    ' Module2.chiffre is set just before chiffrage, and the result
                                    ' is then read from chiffred. It is copied into chiffre2d, the
                                    ' first operand of the window's top row.
                                    Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                                    chiffrage()
                                    Module2.chiffre2d = Module2.chiffred

                                    ' The tile is aligned exactly to the anchor. The neighbour
                                    ' checks below compare exact coordinates from this new
                                    ' position.
                                    triangle33_3.Top = (ctrl.Top)
                                    triangle33_3.Left = (ctrl.Left) + 30
                                    ' Disabling the tile marks it as placed, the same mark the
                                    ' scans look for on other tiles. The scan continues after this
                                    ' snap, so a later anchor that also falls within the window
                                    ' moves the tile again.
                                    triangle33_3.Enabled = False
                                    Module2.trg1 = 1

                                Else
                                    ' The tile has not been disabled on this path, so only its
                                    ' position is restored.
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' This right-neighbour check runs only after a snap. It looks for a placed even-suffix
        ' tile whose Left is exactly 30 more than this tile's and whose Top is the same. Unlike
        ' the snap window, these comparisons allow no tolerance.
        If Module2.trg1 = 1 Then


            For Module2.c = 1 To 61
                For Module2.d = 2 To 6 Step 2
                    Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = Module2.triangle2 Then

                            If (ctrl2.Enabled = False) Then

                                ' The neighbour's g side is looked up here; for example,
                                ' triangle34_2 gives coul34_2g.
                                Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle33_3.Left + 30) = (ctrl2.Left) And (triangle33_3.Top = ctrl2.Top) Then

                                    ' Colour 1 or 4 accepts the neighbour and stores its number in
                                    ' chiffre3g for the second row. On a mismatch the tile, which
                                    ' the snap disabled, is moved back and re-enabled, undoing the
                                    ' placed mark.
                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                        chiffrage()
                                        Module2.chiffre3g = Module2.chiffreg
                                        Module2.trd1 = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        triangle33_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If



        ' This below-neighbour check looks for a placed tile whose Top is exactly 53 greater and
        ' whose Left is the same. Its h side must have colour 3 or 4. Its number goes to chiffre4h
        ' and sets trh1.
        If Module2.trg1 = 1 Then
            For Module2.f = 1 To 61
                For Module2.g = 2 To 6 Step 2

                    Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = Module2.triangle3 Then
                            If (ctrl3.Enabled = False) Then

                                Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle33_3.Top + 53) = (ctrl3.Top) And (triangle33_3.Left = ctrl3.Left) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                        chiffrage()
                                        Module2.chiffre4h = Module2.chiffreh
                                        Module2.trh1 = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        triangle33_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' This overlap check runs whether or not a snap happened. Any disabled odd-suffix tile
        ' sitting exactly on this tile's Top and Left sends the tile back. Suffixes 1, 3 and 5
        ' include triangle33_3 itself, which is disabled after a snap, so the name test stops the
        ' tile from matching itself.
        For Module2.h = 1 To 61
            For Module2.i = 1 To 5 Step 2

                Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = Module2.triangle4 Then
                        If (ctrl4.Enabled = False) Then

                            If triangle33_3.Top = (ctrl4.Top) And
                                triangle33_3.Left = (ctrl4.Left) And
                                ctrl4.Name <> "triangle33_3" Then

                                ' Enabled is set to True both before and after the move. The tile
                                ' ends up enabled at triangle33_2's position, and the window and
                                ' counter steps are skipped.
                                triangle33_3.Enabled = True
                                triangle33_3.Top = triangle33_2.Top
                                triangle33_3.Left = triangle33_2.Left
                                triangle33_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' This builds the exercise window for the snap to the right. Show opens the form
        ' modelessly, so the handler keeps filling its fields after it appears, and each release
        ' that snaps opens a new window.
        If Module2.trg1 = 1 Then
            Dim fenetre1 = New calculseul
            fenetre1.Show()


            ' The top row pairs the anchor's d number, chiffre2d, with this tile's g value of 9.
            ' Operation 1 writes them in that order with a plus sign.
            If (Module2.operation = 1) Then
                fenetre1.chiffre1.Text = Module2.chiffre2d
                fenetre1.chiffre2.Text = Module2.chiffre1g
                fenetre1.signe1.Text = "+"
            ElseIf (Module2.operation = 2) Then
                ' For subtraction the larger number is written first, so the difference to compute
                ' is not negative. Example: chiffre2d of 4 and chiffre1g of 9 give 9 - 4. When the
                ' two are equal, the Else branch writes the same values either way.
                If (Module2.chiffre2d > Module2.chiffre1g) Then
                    fenetre1.chiffre1.Text = Module2.chiffre2d
                    fenetre1.chiffre2.Text = Module2.chiffre1g
                Else
                    fenetre1.chiffre1.Text = Module2.chiffre1g
                    fenetre1.chiffre2.Text = Module2.chiffre2d
                End If
                fenetre1.signe1.Text = "-"
            ElseIf (Module2.operation = 3) Then
                ' For multiplication the order is random. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2. Randomize with no argument reseeds
                ' from the system timer before each draw.
                Randomize()
                Module2.mul = CInt(Int((2 * Rnd()) + 1))
                If (Module2.mul = 1) Then
                    fenetre1.chiffre1.Text = Module2.chiffre2d
                    fenetre1.chiffre2.Text = Module2.chiffre1g
                Else
                    fenetre1.chiffre1.Text = Module2.chiffre1g
                    fenetre1.chiffre2.Text = Module2.chiffre2d
                End If

                fenetre1.signe1.Text = "x"
            ElseIf (Module2.operation = 4) Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If (Module2.chiffre2d > Module2.chiffre1g) Then
                    fenetre1.chiffre1.Text = Module2.chiffre2d
                    fenetre1.chiffre2.Text = Module2.chiffre1g
                Else
                    fenetre1.chiffre1.Text = Module2.chiffre1g
                    fenetre1.chiffre2.Text = Module2.chiffre2d
                End If
                fenetre1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour matched: its g number,
            ' chiffre3g, against this tile's d value of 9, using the same four operation rules as
            ' the top row.
            If (Module2.trd1 = 1) Then
                If (Module2.operation = 1) Then
                    fenetre1.chiffre3.Text = Module2.chiffre3g
                    fenetre1.chiffre4.Text = Module2.chiffre1d
                    fenetre1.signe2.Text = "+"
                ElseIf (Module2.operation = 2) Then
                    If (Module2.chiffre3g > Module2.chiffre1d) Then
                        fenetre1.chiffre3.Text = Module2.chiffre3g
                        fenetre1.chiffre4.Text = Module2.chiffre1d
                    Else
                        fenetre1.chiffre3.Text = Module2.chiffre1d
                        fenetre1.chiffre4.Text = Module2.chiffre3g
                    End If
                    fenetre1.signe2.Text = "-"
                ElseIf (Module2.operation = 3) Then
                    Randomize()
                    Module2.mul = CInt(Int((2 * Rnd()) + 1))
                    If (Module2.mul = 1) Then
                        fenetre1.chiffre3.Text = Module2.chiffre3g
                        fenetre1.chiffre4.Text = Module2.chiffre1d
                    Else
                        fenetre1.chiffre3.Text = Module2.chiffre1d
                        fenetre1.chiffre4.Text = Module2.chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"
                ElseIf (Module2.operation = 4) Then
                    If (Module2.chiffre3g > Module2.chiffre1d) Then
                        fenetre1.chiffre3.Text = Module2.chiffre3g
                        fenetre1.chiffre4.Text = Module2.chiffre1d
                    Else
                        fenetre1.chiffre3.Text = Module2.chiffre1d
                        fenetre1.chiffre4.Text = Module2.chiffre3g
                    End If
                    fenetre1.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the below neighbour matched: chiffre4h against
            ' this tile's b value of 6.
            If (Module2.trh1 = 1) Then
                If (Module2.operation = 1) Then

                    fenetre1.chiffre5.Text = Module2.chiffre4h
                    fenetre1.chiffre6.Text = Module2.chiffre1b
                    fenetre1.signe3.Text = "+"
                ElseIf (Module2.operation = 2) Then

                    If (Module2.chiffre4h > Module2.chiffre1b) Then

                        fenetre1.chiffre5.Text = Module2.chiffre4h
                        fenetre1.chiffre6.Text = Module2.chiffre1b
                    Else
                        fenetre1.chiffre5.Text = Module2.chiffre1b
                        fenetre1.chiffre6.Text = Module2.chiffre4h

                    End If
                    fenetre1.signe3.Text = "-"
                ElseIf (Module2.operation = 3) Then
                    Randomize()
                    Module2.mul = CInt(Int((2 * Rnd()) + 1))
                    If (Module2.mul = 1) Then
                        fenetre1.chiffre5.Text = Module2.chiffre4h
                        fenetre1.chiffre6.Text = Module2.chiffre1b
                    Else
                        fenetre1.chiffre5.Text = Module2.chiffre1b
                        fenetre1.chiffre6.Text = Module2.chiffre4h

                    End If
                    fenetre1.signe3.Text = "x"
                ElseIf (Module2.operation = 4) Then
                    If (Module2.chiffre4h > Module2.chiffre1b) Then

                        fenetre1.chiffre5.Text = Module2.chiffre4h
                        fenetre1.chiffre6.Text = Module2.chiffre1b
                    Else
                        fenetre1.chiffre5.Text = Module2.chiffre1b
                        fenetre1.chiffre6.Text = Module2.chiffre4h

                    End If
                    fenetre1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both operands and in its result box.
            ' The result box is also disabled, so no answer can be typed into it.
            If (Module2.trd1 = 0) Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If
            If (Module2.trh1 = 0) Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If

            ' When neither extra row is present, the total box is set to "/" and disabled as well,
            ' leaving only the top row to answer.
            If (Module2.trd1 = 0 And Module2.trh1 = 0) Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a label of nombrechiffre followed
            ' by " x". Labels for rows left at "/" are not touched. CStr turns the number into
            ' text before + joins the two strings.
            If (Module2.chiffremultiple = 1) Then
                fenetre1.m1.Text = CStr(Module2.nombrechiffre) + " x"
                fenetre1.m2.Text = CStr(Module2.nombrechiffre) + " x"
                If (Module2.trd1 = 1) Then
                    fenetre1.m3.Text = CStr(Module2.nombrechiffre) + " x"
                    fenetre1.m4.Text = CStr(Module2.nombrechiffre) + " x"
                End If
                If (Module2.trh1 = 1) Then
                    fenetre1.m5.Text = CStr(Module2.nombrechiffre) + " x"
                    fenetre1.m6.Text = CStr(Module2.nombrechiffre) + " x"
                End If
            End If

        End If


        ' Second attempt, run only when the first did not snap: place the tile to the left of a
        ' placed tile. This uses the anchor's g side and a target Left of the anchor's Left minus
        ' 30.
        If (Module2.trg1 = 0) Then
            For Module2.a = 1 To 61
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = Module2.triangle Then

                            If ((ctrl.Enabled = False) _
                                    And (ctrl.Top) < (socle1.Top) - (triangle1_1.Height)) Then

                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same ±10 window applies, now around the anchor's Left minus
                                ' 30. Example: an anchor at Left 100, Top 200 and a release at
                                ' Left 62, Top 204 give offsets -8 and 4, so the tile snaps to
                                ' Left 70, Top 200.
                                If ((triangle33_3.Top) - (ctrl.Top) <= 10 _
                                        And (triangle33_3.Top) - (ctrl.Top) >= -10 _
                                        And (triangle33_3.Left) - (ctrl.Left - 30) <= 10 _
                                        And (triangle33_3.Left) - (ctrl.Left - 30) >= -10) Then


                                    If (Module2.couleur = 1 Or Module2.couleur = 4) Then

                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                        chiffrage()
                                        Module2.chiffre2g = Module2.chiffreg

                                        triangle33_3.Top = (ctrl.Top)
                                        triangle33_3.Left = (ctrl.Left) - 30
                                        triangle33_3.Enabled = False
                                        ' Besides trg2, this path alone sets Module2.gauche to 1,
                                        ' and no line of this handler clears it.
                                        Module2.trg2 = 1
                                        Module2.gauche = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' This checks for a neighbour on the far side of the new spot. It looks for a placed
            ' tile whose Left is exactly 30 less and whose Top is the same. Its d side must have
            ' colour 2 or 4, and its number becomes chiffre3d.
            If (Module2.trg2 = 1) Then
                For Module2.c = 1 To 61
                    For Module2.d = 2 To 6 Step 2
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = Module2.triangle2 Then

                                If (ctrl2.Enabled = False) Then

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If ((triangle33_3.Left - 30) = ctrl2.Left) And (triangle33_3.Top = ctrl2.Top) Then

                                        If (Module2.couleur = 2 Or Module2.couleur = 4) Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd2 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The below-neighbour check for the left snap follows the same rule as the one after
            ' the right snap, writing chiffre4h and trh2.
            If Module2.trg2 = 1 Then
                For Module2.f = 1 To 61
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = Module2.triangle3 Then
                                If (ctrl3.Enabled = False) Then

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If ((triangle33_3.Top) + (53) = (ctrl3.Top)) And ((triangle33_3.Left) = (ctrl3.Left)) Then
                                        If (Module2.couleur = 3 Or Module2.couleur = 4) Then

                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            Module2.chiffre4h = Module2.chiffreh
                                            Module2.trh2 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' This is the same overlap check as after the first attempt. It runs again because
            ' this attempt may have moved the tile.
            For Module2.h = 1 To 61
                For Module2.i = 1 To 5 Step 2

                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = Module2.triangle4 Then
                            If (ctrl4.Enabled = False) Then

                                If triangle33_3.Top = (ctrl4.Top) And
                                    triangle33_3.Left = (ctrl4.Left) And
                                    ctrl4.Name <> "triangle33_3" Then

                                    triangle33_3.Enabled = True
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' This is the window for the left snap. The top row pairs the anchor's g number,
            ' chiffre2g, with this tile's d value of 9. The second row pairs chiffre3d with the g
            ' value of 9, and the third pairs chiffre4h with the b value of 6.
            If (Module2.trg2 = 1) Then
                Dim fenetre2 = New calculseul
                fenetre2.Show()


                If (Module2.operation = 1) Then
                    fenetre2.chiffre1.Text = Module2.chiffre2g
                    fenetre2.chiffre2.Text = Module2.chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf (Module2.operation = 2) Then
                    ' As in the first window, subtraction writes the larger operand first.
                    If (Module2.chiffre2g > Module2.chiffre1d) Then
                        fenetre2.chiffre1.Text = Module2.chiffre2g
                        fenetre2.chiffre2.Text = Module2.chiffre1d
                    Else
                        fenetre2.chiffre1.Text = Module2.chiffre1d
                        fenetre2.chiffre2.Text = Module2.chiffre2g
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf (Module2.operation = 3) Then
                    ' Multiplication picks a random order, 1 or 2, exactly as in the first window.
                    Randomize()
                    Module2.mul = CInt(Int((2 * Rnd()) + 1))
                    If (Module2.mul = 1) Then
                        fenetre2.chiffre1.Text = Module2.chiffre2g
                        fenetre2.chiffre2.Text = Module2.chiffre1d
                    Else
                        fenetre2.chiffre1.Text = Module2.chiffre1d
                        fenetre2.chiffre2.Text = Module2.chiffre2g
                    End If

                    fenetre2.signe1.Text = "x"
                ElseIf (Module2.operation = 4) Then
                    If (Module2.chiffre2g > Module2.chiffre1d) Then
                        fenetre2.chiffre1.Text = Module2.chiffre2g
                        fenetre2.chiffre2.Text = Module2.chiffre1d
                    Else
                        fenetre2.chiffre1.Text = Module2.chiffre1d
                        fenetre2.chiffre2.Text = Module2.chiffre2g
                    End If
                    fenetre2.signe1.Text = ":"
                End If

                If (Module2.trd2 = 1) Then
                    If (Module2.operation = 1) Then
                        fenetre2.chiffre3.Text = Module2.chiffre3d
                        fenetre2.chiffre4.Text = Module2.chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf (Module2.operation = 2) Then
                        If (Module2.chiffre3d > Module2.chiffre1g) Then
                            fenetre2.chiffre3.Text = Module2.chiffre3d
                            fenetre2.chiffre4.Text = Module2.chiffre1g
                        Else

                            fenetre2.chiffre3.Text = Module2.chiffre1g
                            fenetre2.chiffre4.Text = Module2.chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf (Module2.operation = 3) Then
                        Randomize()
                        Module2.mul = CInt(Int((2 * Rnd()) + 1))
                        If (Module2.mul = 1) Then
                            fenetre2.chiffre3.Text = Module2.chiffre3d
                            fenetre2.chiffre4.Text = Module2.chiffre1g
                        Else
                            fenetre2.chiffre3.Text = Module2.chiffre1g
                            fenetre2.chiffre4.Text = Module2.chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf (Module2.operation = 4) Then
                        If (Module2.chiffre3d > Module2.chiffre1g) Then
                            fenetre2.chiffre3.Text = Module2.chiffre3d
                            fenetre2.chiffre4.Text = Module2.chiffre1g
                        Else

                            fenetre2.chiffre3.Text = Module2.chiffre1g
                            fenetre2.chiffre4.Text = Module2.chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If

                If (Module2.trh2 = 1) Then
                    If (Module2.operation = 1) Then
                        fenetre2.chiffre5.Text = Module2.chiffre4h
                        fenetre2.chiffre6.Text = Module2.chiffre1b
                        fenetre2.signe3.Text = "+"
                    ElseIf (Module2.operation = 2) Then
                        If (Module2.chiffre4h > Module2.chiffre1b) Then
                            fenetre2.chiffre5.Text = Module2.chiffre4h
                            fenetre2.chiffre6.Text = Module2.chiffre1b
                        Else
                            fenetre2.chiffre5.Text = Module2.chiffre1b
                            fenetre2.chiffre6.Text = Module2.chiffre4h
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf (Module2.operation = 3) Then

                        Randomize()
                        Module2.mul = CInt(Int((2 * Rnd()) + 1))
                        If (Module2.mul = 1) Then
                            fenetre2.chiffre5.Text = Module2.chiffre4h
                            fenetre2.chiffre6.Text = Module2.chiffre1b
                        Else
                            fenetre2.chiffre5.Text = Module2.chiffre1b
                            fenetre2.chiffre6.Text = Module2.chiffre4h
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf (Module2.operation = 4) Then
                        If (Module2.chiffre4h > Module2.chiffre1b) Then

                            fenetre2.chiffre5.Text = Module2.chiffre4h
                            fenetre2.chiffre6.Text = Module2.chiffre1b
                        Else
                            fenetre2.chiffre5.Text = Module2.chiffre1b
                            fenetre2.chiffre6.Text = Module2.chiffre4h
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked with "/" and disabled by the same rules as
                ' in the first window.
                If (Module2.trd2 = 0) Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If
                If (Module2.trh2 = 0) Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If
                If (Module2.trd2 = 0 And Module2.trh2 = 0) Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If
                If (Module2.chiffremultiple = 1) Then
                    fenetre2.m1.Text = CStr(Module2.nombrechiffre) + " x"
                    fenetre2.m2.Text = CStr(Module2.nombrechiffre) + " x"
                    If (Module2.trd2 = 1) Then
                        fenetre2.m3.Text = CStr(Module2.nombrechiffre) + " x"
                        fenetre2.m4.Text = CStr(Module2.nombrechiffre) + " x"
                    End If
                    If (Module2.trh2 = 1) Then
                        fenetre2.m5.Text = CStr(Module2.nombrechiffre) + " x"
                        fenetre2.m6.Text = CStr(Module2.nombrechiffre) + " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, run only when neither side snap happened: place the tile on top of a
        ' placed tile, using the anchor's h side.
        If (Module2.trg1 = 0 And Module2.trg2 = 0) Then
            For Module2.a = 1 To 61
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = Module2.triangle Then

                            If ((ctrl.Enabled = False) _
                                    And (ctrl.Top) < (socle1.Top) - (triangle1_1.Height)) Then

                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The window is centred 53 above the anchor. The tile's Top minus
                                ' the anchor's Top plus 53 must lie within ±10, and its Left must
                                ' be within ±10 of the anchor's. Example: an anchor at Top 300,
                                ' Left 100 and a release at Top 250, Left 95 give 3 and -5, so the
                                ' tile snaps to Top 247, Left 100.
                                If ((triangle33_3.Top) - (ctrl.Top) + 53 <= 10 _
                                        And (triangle33_3.Top) - (ctrl.Top) + 53 >= -10 _
                                        And (triangle33_3.Left) - (ctrl.Left) <= 10 _
                                        And (triangle33_3.Left) - (ctrl.Left) >= -10) Then

                                    If (Module2.couleur = 3 Or Module2.couleur = 4) Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                        chiffrage()
                                        Module2.chiffre2h = Module2.chiffreh

                                        ' Top is set 53 above the anchor, the same vertical
                                        ' spacing the below-neighbour checks use.
                                        triangle33_3.Top = (ctrl.Top) - (53)
                                        triangle33_3.Left = (ctrl.Left)
                                        triangle33_3.Enabled = False
                                        Module2.trg3 = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left-neighbour check for the upper snap: Left exactly 30 less and the same Top, with
            ' the d side needing colour 2 or 4. The number is stored in chiffre3d.
            If Module2.trg3 = 1 Then
                For Module2.c = 1 To 61
                    For Module2.d = 2 To 6 Step 2

                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = Module2.triangle2 Then

                                If ctrl2.Enabled = False Then

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle33_3.Left - 30) = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then

                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd3 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Right-neighbour check: Left exactly 30 more and the same Top, with the g side
            ' needing colour 1 or 4. The number is stored in chiffre3g. A match here sets the same
            ' trd3 flag as the left-neighbour scan just above.
            If (Module2.trg3 = 1) Then
                For Module2.f = 1 To 61
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = Module2.triangle3 Then

                                If ctrl3.Enabled = False Then

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle33_3.Left + 30 = ctrl3.Left And triangle33_3.Top = ctrl3.Top Then

                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            Module2.chiffre3g = Module2.chiffreg
                                            Module2.trd3 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap check runs once more, on the upper snap's final position.
            For Module2.h = 1 To 61
                For Module2.i = 1 To 5 Step 2

                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = Module2.triangle4 Then
                            If (ctrl4.Enabled = False) Then

                                If triangle33_3.Top = (ctrl4.Top) And
                                    triangle33_3.Left = (ctrl4.Left) And
                                    ctrl4.Name <> "triangle33_3" Then

                                    triangle33_3.Enabled = True
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' This is the window for the upper snap. The top row pairs the anchor's h number,
            ' chiffre2h, with this tile's b value of 6. When trd3 is 1, the second row pairs
            ' chiffre3d with the g value of 9.
            If (Module2.trg3 = 1) Then
                Dim fenetre3 = New calculseul
                fenetre3.Show()


                If (Module2.operation = 1) Then
                    fenetre3.chiffre1.Text = Module2.chiffre2h
                    fenetre3.chiffre2.Text = Module2.chiffre1b
                    fenetre3.signe1.Text = "+"
                ElseIf (Module2.operation = 2) Then
                    If (Module2.chiffre2h > Module2.chiffre1b) Then
                        fenetre3.chiffre1.Text = Module2.chiffre2h
                        fenetre3.chiffre2.Text = Module2.chiffre1b
                    Else
                        fenetre3.chiffre1.Text = Module2.chiffre1b
                        fenetre3.chiffre2.Text = Module2.chiffre2h
                    End If
                    fenetre3.signe1.Text = "-"
                ElseIf (Module2.operation = 3) Then
                    Randomize()
                    Module2.mul = CInt(Int((2 * Rnd()) + 1))
                    If (Module2.mul = 1) Then
                        fenetre3.chiffre1.Text = Module2.chiffre2h
                        fenetre3.chiffre2.Text = Module2.chiffre1b
                    Else
                        fenetre3.chiffre1.Text = Module2.chiffre1b
                        fenetre3.chiffre2.Text = Module2.chiffre2h
                    End If
                    fenetre3.signe1.Text = "x"
                ElseIf (Module2.operation = 4) Then
                    If (Module2.chiffre2h > Module2.chiffre1b) Then
                        fenetre3.chiffre1.Text = Module2.chiffre2h
                        fenetre3.chiffre2.Text = Module2.chiffre1b
                    Else
                        fenetre3.chiffre1.Text = Module2.chiffre1b
                        fenetre3.chiffre2.Text = Module2.chiffre2h
                    End If
                    fenetre3.signe1.Text = ":"
                End If
                If (Module2.trd3 = 1) Then
                    If (Module2.operation = 1) Then
                        fenetre3.chiffre3.Text = Module2.chiffre3d
                        fenetre3.chiffre4.Text = Module2.chiffre1g
                        fenetre3.signe2.Text = "+"
                    ElseIf (Module2.operation = 2) Then
                        If (Module2.chiffre3d > Module2.chiffre1g) Then
                            fenetre3.chiffre3.Text = Module2.chiffre3d
                            fenetre3.chiffre4.Text = Module2.chiffre1g
                        Else
                            fenetre3.chiffre3.Text = Module2.chiffre1g
                            fenetre3.chiffre4.Text = Module2.chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"
                    ElseIf (Module2.operation = 3) Then
                        Randomize()
                        Module2.mul = CInt(Int((2 * Rnd()) + 1))
                        If (Module2.mul = 1) Then
                            fenetre3.chiffre3.Text = Module2.chiffre3d
                            fenetre3.chiffre4.Text = Module2.chiffre1g
                        Else
                            fenetre3.chiffre3.Text = Module2.chiffre1g
                            fenetre3.chiffre4.Text = Module2.chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"
                    ElseIf (Module2.operation = 4) Then
                        If (Module2.chiffre3d > Module2.chiffre1g) Then
                            fenetre3.chiffre3.Text = Module2.chiffre3d
                            fenetre3.chiffre4.Text = Module2.chiffre1g
                        Else
                            fenetre3.chiffre3.Text = Module2.chiffre1g
                            fenetre3.chiffre4.Text = Module2.chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"
                    End If
                End If

                If (Module2.trh3 = 1) Then
                    If (Module2.operation = 1) Then
                        fenetre3.chiffre5.Text = Module2.chiffre4h
                        fenetre3.chiffre6.Text = Module2.chiffre1b
                        fenetre3.signe3.Text = "+"
                    ElseIf (Module2.operation = 2) Then
                        If (Module2.chiffre4h > Module2.chiffre1b) Then
                            fenetre3.chiffre5.Text = Module2.chiffre4h
                            fenetre3.chiffre6.Text = Module2.chiffre1b
                        Else
                            fenetre3.chiffre5.Text = Module2.chiffre1b
                            fenetre3.chiffre6.Text = Module2.chiffre4h
                        End If
                        fenetre3.signe3.Text = "-"
                    ElseIf (Module2.operation = 3) Then
                        Randomize()
                        Module2.mul = CInt(Int((2 * Rnd()) + 1))
                        If (Module2.mul = 1) Then
                            fenetre3.chiffre5.Text = Module2.chiffre4h
                            fenetre3.chiffre6.Text = Module2.chiffre1b
                        Else
                            fenetre3.chiffre5.Text = Module2.chiffre1b
                            fenetre3.chiffre6.Text = Module2.chiffre4h
                        End If
                        fenetre3.signe3.Text = "x"
                    ElseIf (Module2.operation = 4) Then
                        If (Module2.chiffre4h > Module2.chiffre1b) Then
                            fenetre3.chiffre5.Text = Module2.chiffre4h
                            fenetre3.chiffre6.Text = Module2.chiffre1b
                        Else
                            fenetre3.chiffre5.Text = Module2.chiffre1b
                            fenetre3.chiffre6.Text = Module2.chiffre4h
                        End If
                        fenetre3.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and the total are blanked and disabled here too, as in the other two
                ' windows.
                If (Module2.trd3 = 0) Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If
                If (Module2.trh3 = 0) Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If
                If (Module2.trd3 = 0 And Module2.trh3 = 0) Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If
                If (Module2.chiffremultiple = 1) Then
                    fenetre3.m1.Text = CStr(Module2.nombrechiffre) + " x"
                    fenetre3.m2.Text = CStr(Module2.nombrechiffre) + " x"
                    If (Module2.trd3 = 1) Then
                        fenetre3.m3.Text = CStr(Module2.nombrechiffre) + " x"
                        fenetre3.m4.Text = CStr(Module2.nombrechiffre) + " x"
                    End If
                    If (Module2.trh3 = 1) Then
                        fenetre3.m5.Text = CStr(Module2.nombrechiffre) + " x"
                        fenetre3.m6.Text = CStr(Module2.nombrechiffre) + " x"
                    End If
                End If

            End If
        End If

        ' A snap on any of the three attempts adds one placed tile to compteurtriangle and shows
        ' the new count in compteur. The early exits above never reach this step, so rejected
        ' drops are not counted.
        If (Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1) Then
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            compteur.Text = Module2.compteurtriangle
        End If
        ' When no attempt snapped, the tile returns to triangle33_2's position. No attempt
        ' disabled it on this path, so Enabled is left as it is.
        If (Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0) Then
            triangle33_3.Top = triangle33_2.Top
            triangle33_3.Left = triangle33_2.Left
        End If
    End Sub
End Class
