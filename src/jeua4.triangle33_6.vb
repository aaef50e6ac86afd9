' Handles the mouse release on the draggable piece triangle33_6. A right click swaps it for
' triangle33_1. A left release tries three placements in turn, stopping at the first that snaps:
' to the right of a placed piece, to its left, or below it. Each attempt checks side colours
' through couleur_triangle, reads side values through chiffrage, then looks for more neighbours at
' exact offsets. A successful snap opens one calculseul window filled with up to three operand
' pairs and raises the placement counter. All of this goes through form-level state:
' couleur1/couleur, chiffre/chiffred/chiffreg/chiffreb and the chiffre2x–chiffre4x slots.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Any Exit Sub before the end leaves the piece at its reset position (or wherever the last
    ''' snap put it), with no window opened and no count added. So every rejection path must come
    ''' before the window-building blocks.
    ''' </summary>
    Private Sub triangle33_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_6.MouseUpEvent
        ' At most one of these windows is created per drop. The three placement attempts are
        ' mutually exclusive through trg1/trg2/trg3, so only one of the Show blocks can run.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul
        'clique droit
        If e.button = 2 Then
            ' The rest of the handler does not run after this swap; there is no Exit Sub here.
            triangle33_6.Visible = False
            ' A right click hides this piece and shows triangle33_1 in front of the other
            ' controls. triangle33_1 is also the home position that every rejected drop below
            ' returns to.
            triangle33_1.Visible = True
            triangle33_1.BringToFront()
            ' Exit Sub ends the handler right after the swap, so a right click never snaps the
            ' piece, opens a window or changes the counter.
            Exit Sub
        End If
        'relâchement du bouton de la sourie
        If e.button = 1 Then _mouseDown = False
        ' These flags are reset on every release because they steer the rest of the handler. trgN
        ' marks that attempt N snapped; trdN and trhN mark that its second and third neighbour
        ' rows were found. Stale values would open a window or fill rows for a previous drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own values on its g, d and h sides. Each one becomes the second
        ' operand paired with a neighbour's value in the window rows below.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 6
        'si le triangle est placé dans une case vide
        For a = 1 To 61
            ' The scan builds names triangle1_1, triangle1_3, triangle1_5 up to triangle61_5 (odd
            ' suffixes only). It finds each one by walking all of Panel1.Controls, so every name
            ' costs a full pass over the panel. The scan does not stop after a snap, so later
            ' controls are tested against the new position.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The Top test requires the
                        ' piece to sit higher than socle1's top by more than triangle1_1's height,
                        ' so a drop at or near socle1 is never snapped by this first attempt.
                        If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix.
                            ' "triangle12_3" gives "12_3", so couleur1 becomes "coul12_3d", with
                            ' the trailing letter naming the side being matched. couleur1 is set
                            ' before couleur_triangle is called, and couleur is read after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is tolerated within ±10 both ways around a target at the
                            ' control's Top and 30 right of its Left. Example: control at Left
                            ' 100, Top 200 gives target (130, 200). A drop at Left 137, Top 195
                            ' gives 7 and -5, both in range, so the piece snaps to (130, 200).
                            If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left + 30) <= 10 And triangle33_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d side matches when couleur is 1 or 4. Every side test in
                                ' this handler also accepts 4.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is handed the same d-suffixed name. The code then
                                    ' reads chiffred and keeps it in chiffre2d as the first
                                    ' operand of the window's first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates because the neighbour loops
                                    ' below compare positions with = and no tolerance. Disabling
                                    ' the piece marks it as placed, the same test the loops use to
                                    ' recognise other placed pieces.
                                    triangle33_6.Top = ctrl.Top
                                    triangle33_6.Left = ctrl.Left + 30
                                    triangle33_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the snap target sends the piece back to
                                    ' triangle33_1's position and ends the handler. Nothing is
                                    ' counted and no window opens.
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'si le triangle est placé dans une autre case
        If trg1 = 1 Then
            ' This runs only after the first snap. It looks for a placed piece exactly 30 to the
            ' right at the same Top and checks that piece's g side.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match is exact. Example: piece snapped at (130, 200) matches
                                ' only a control at Left 160, Top 200.
                                If triangle33_6.Left + 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g value is stored for the second window
                                        ' row and is paired with this piece's own chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a neighbour also re-enables the piece,
                                        ' undoing the Enabled = False set during the snap. The
                                        ' piece then goes home and the handler ends before any
                                        ' window opens.
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        triangle33_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            ' Third check of the first attempt: a placed piece whose Top is exactly 53 less at the
            ' same Left, with its b side tested. Example: piece at Top 200, Left 130 matches a
            ' control at Top 147, Left 130.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third window row here. The second
                                        ' attempt writes the same variable for its own third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        triangle33_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The occupancy check walks the even-suffixed names (_2, _4, _6). If a placed one sits at
        ' exactly the piece's position, the drop is undone. The name test excludes triangle33_6
        ' itself, which is part of this scan and is disabled once snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                ' This exit comes after trg1 may already be 1 but before the
                                ' window and counter blocks, so an occupied spot leaves no trace
                                ' besides the piece's return home.
                                triangle33_6.Enabled = True
                                triangle33_6.Top = triangle33_1.Top
                                triangle33_6.Left = triangle33_1.Left
                                triangle33_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul window is created and shown before its fields are filled. The
            ' fields are set afterwards through its controls chiffre1 to chiffre6, signe1 to
            ' signe3, resultat2, resultat3, total and m1 to m6.
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves the row's operand and sign fields as the window created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger value is put first. Example: chiffre2d 4 against
                    ' chiffre1g 9 fails the test, so the row reads 9 - 4. Equal values take the
                    ' else branch, with the piece's own digit first.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. Example: Rnd 0.73 gives 2.46, then 2, so the piece's own
                        ' digit goes first. Randomize reseeds from the timer before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first order as subtraction.
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second row pairs the right neighbour's g value (chiffre3g) with this piece's d
            ' value.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul1.chiffre3.Text = chiffre3g
                                    calculseul1.chiffre4.Text = chiffre1d
                                Else
                                    calculseul1.chiffre3.Text = chiffre1d
                                    calculseul1.chiffre4.Text = chiffre3g
                                End If
                                calculseul1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' The third row pairs the upper neighbour's b value (chiffre4b) with this piece's h
            ' value, in the same operation-dependent order.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculseul1.chiffre5.Text = chiffre4b
                                    calculseul1.chiffre6.Text = chiffre1h
                                Else
                                    calculseul1.chiffre5.Text = chiffre1h
                                    calculseul1.chiffre6.Text = chiffre4b
                                End If
                                calculseul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour is shown as "/" and its result box is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. With at least one extra row
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre and "
            ' x" as a prefix. For example, nombrechiffre 3 gives "3 x". m1 and m2 are always set,
            ' while m3 to m6 follow their row flags.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second attempt runs only if the first did not snap. It targets a spot 30 left of a
        ' placed piece and tests that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: control at Left 100, Top 200 gives target Left 70. A
                                ' drop at Left 63, Top 204 gives -7 and 4, so it snaps to (70,
                                ' 200). Like the first attempt, it is limited to drops above
                                ' socle1.
                                If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left - 30) <= 10 And triangle33_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_6.Top = ctrl.Top
                                        triangle33_6.Left = ctrl.Left - 30
                                        triangle33_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks for a placed piece exactly 30 to the left at the same Top and tests its
            ' d side. A mismatch re-enables the piece and sends it home.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d holds the left neighbour's d value for the
                                            ' second row, paired with this piece's g value.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same upper-neighbour check as in the first attempt: Top exactly 53 less at the
            ' same Left, with the b side tested.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the occupancy check for the second attempt's position, before its
            ' window is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this window the first row pairs the snap target's g value (chiffre2g) with this
            ' piece's d value. The remaining rows mirror the first attempt with left and right
            ' swapped.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger-first order for subtraction: chiffre2g 7 against chiffre1d 9
                        ' gives 9 - 7.
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row pairs the left neighbour's d value with this piece's g value.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul2.chiffre3.Text = chiffre3d
                                        calculseul2.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul2.chiffre3.Text = chiffre1g
                                        calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The third row pairs the upper neighbour's b value with this piece's h value.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul2.chiffre5.Text = chiffre4b
                                calculseul2.chiffre6.Text = chiffre1h
                            Else
                                calculseul2.chiffre5.Text = chiffre1h
                                calculseul2.chiffre6.Text = chiffre4b
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4b
                                    calculseul2.chiffre6.Text = chiffre1h
                                Else
                                    calculseul2.chiffre5.Text = chiffre1h
                                    calculseul2.chiffre6.Text = chiffre4b
                                End If
                                calculseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculseul2.chiffre5.Text = chiffre4b
                                        calculseul2.chiffre6.Text = chiffre1h
                                    Else
                                        calculseul2.chiffre5.Text = chiffre1h
                                        calculseul2.chiffre6.Text = chiffre4b
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a neighbour get "/" and a disabled result box, as in the first
                ' window.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Same nombrechiffre prefixing as the first window, applied to this window's
                ' filled rows.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third attempt runs only when neither side placement snapped. It puts the piece
        ' directly below a placed piece and tests that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 below the control at the same Left, with ±10
                                ' tolerance. Example: control at Top 147, Left 130 and a drop at
                                ' Top 205, Left 128 give 5 and -2, so it snaps to (130, 200).
                                If triangle33_6.Top - ctrl.Top - 53 <= 10 And triangle33_6.Top - ctrl.Top - 53 >= -10 And triangle33_6.Left - ctrl.Left <= 10 And triangle33_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap uses exact values so the neighbour loops can
                                        ' compare with =, and disabling the piece marks it as
                                        ' placed.
                                        triangle33_6.Top = ctrl.Top + 53
                                        triangle33_6.Left = ctrl.Left
                                        triangle33_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks for a placed piece exactly 30 to the left at the same Top and tests its
            ' d side for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This checks for a placed piece exactly 30 to the right at the same Top and tests its
            ' g side. A mismatch re-enables the piece, returns it home and ends the handler.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_6.Left + 30 = ctrl3.Left And triangle33_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the occupancy check for the third attempt's position before its window
            ' opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row of this window pairs the upper piece's b value (chiffre2b) with this
            ' piece's h value.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculseul3.chiffre1.Text = chiffre2b
                            calculseul3.chiffre2.Text = chiffre1h
                        Else
                            calculseul3.chiffre1.Text = chiffre1h
                            calculseul3.chiffre2.Text = chiffre2b
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2b
                                calculseul3.chiffre2.Text = chiffre1h
                            Else
                                calculseul3.chiffre1.Text = chiffre1h
                                calculseul3.chiffre2.Text = chiffre2b
                            End If
                            calculseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul3.chiffre1.Text = chiffre2b
                                    calculseul3.chiffre2.Text = chiffre1h
                                Else
                                    calculseul3.chiffre1.Text = chiffre1h
                                    calculseul3.chiffre2.Text = chiffre2b
                                End If
                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row pairs the left neighbour's d value with this piece's g value, as
                ' in the second attempt.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul3.chiffre3.Text = chiffre3d
                                        calculseul3.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul3.chiffre3.Text = chiffre1g
                                        calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul3.chiffre5.Text = chiffre4g
                                calculseul3.chiffre6.Text = chiffre1d
                            Else
                                calculseul3.chiffre5.Text = chiffre1d
                                calculseul3.chiffre6.Text = chiffre4g
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4g
                                    calculseul3.chiffre6.Text = chiffre1d
                                Else
                                    calculseul3.chiffre5.Text = chiffre1d
                                    calculseul3.chiffre6.Text = chiffre4g
                                End If
                                calculseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul3.chiffre5.Text = chiffre4g
                                        calculseul3.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul3.chiffre5.Text = chiffre1d
                                        calculseul3.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows are shown as "/" with disabled result boxes.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Same nombrechiffre prefixing, applied only to rows whose flags are 1.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'si le produit n'a pas été trouvé retour à l'emplacement initial
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no attempt snapped and no earlier exit ran, the piece returns to triangle33_1's
            ' position. Enabled is left as it was on entry.
            triangle33_6.Top = triangle33_1.Top
            triangle33_6.Left = triangle33_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only one of the three attempts can snap, so the count rises by at most one per
            ' release. compteur shows the running total held in compteurtriangle.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
