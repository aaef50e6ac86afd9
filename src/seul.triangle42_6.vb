' Handles the release of the draggable piece triangle42_6 on the pyramid board in Panel1. A right
' click swaps it for triangle42_1. Otherwise the code tries three placements in turn: to the right
' of a placed base triangle, to its left, or below it. Each attempt finds placed controls by
' generated name, checks the touching side's colour through couleur_triangle and reads that side's
' number through chiffrage, then looks for further neighbours at exact pixel offsets. An accepted
' drop opens a new calculseul form with one to three operations, each pairing this piece's fixed
' numbers with its neighbours', and raises compteurtriangle. A rejected drop returns the piece to
' triangle42_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on the piece. The flags trg1 to trh3 and the chiffre values are
    ''' declared outside this handler and shared with the rest of seul. Each release therefore
    ''' clears them first. Every rejection path leaves through Exit Sub before any calculseul form
    ''' is created or compteurtriangle changes.
    ''' </summary>
    Private Sub triangle42_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_6.MouseUpEvent


        'le triangle avec un 4 se remet à sa place s'il est déposé en dehors de la pyramide
        If e.button = 2 Then
            ' A right click hides this copy and shows triangle42_1 in front. The snapping tests
            ' below do not run for the same release.
            triangle42_6.Visible = False
            triangle42_1.Visible = True
            triangle42_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than the right one still goes
        ' through all of the placement tests below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The suffix 1, 2 or 3 names the placement attempt. trg records whether the piece snapped
        ' in that attempt, and trd and trh record whether each of the two further neighbours was
        ' found. They must be cleared on every release, because the later blocks decide what to
        ' show purely from these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'chiffre qui doit apparaitre apres la rotation
        chiffre1g = 3
        chiffre1d = 7
        chiffre1h = 7

        'TRIANGLES BRANCHES GAUCHES E----------------------------------------------------------------------------------------------------------------------------------------------------------------------
        'TRIANGLE BASE
        For a = 1 To 61
            ' The two loops generate the odd-suffix names triangle1_1 through triangle61_5, which
            ' is 61 × 3 = 183 names. Each name is looked up by scanning every control in Panel1.
            ' Even suffixes, such as this piece's own 6, are only examined in the overlap scan
            ' further down.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, because this code disables a
                        ' piece once it snaps. The drop is also ignored unless the piece's Top is
                        ' above socle1 by more than one triangle height. For example, with
                        ' socle1.Top = 500 and triangle1_1.Height = 53, the piece needs a Top
                        ' below 447.
                        If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle". So
                            ' triangle42_1 gives 42_1, and couleur1 becomes coul42_1d. That is the
                            ' key for the d side, the side this piece touches when it sits 30 px
                            ' to the right of that triangle.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The piece snaps if it falls within a 10 px window on each axis
                            ' around the slot 30 px right of the placed triangle. Example: ctrl at
                            ' Left 200, Top 100, and the piece released at Left 236, Top 94. Then
                            ' 236 - 230 = 6 and 94 - 100 = -6, both within range, so the piece
                            ' moves to Left 230, Top 100.
                            If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left + 30) <= 10 And triangle42_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur is read after couleur_triangle has run on the key in
                                ' couleur1. On a d side, the values 1 to 4 are accepted. Any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' The same key is passed to chiffrage through the shared
                                    ' chiffre field. The d result it leaves is copied into
                                    ' chiffre2d, which becomes the placed triangle's operand in
                                    ' row 1 of the form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    'le triangle se place sur l'emplacement droit de la pyramide
                                    triangle42_6.Top = ctrl.Top
                                    ' From here on, the piece holds the exact slot coordinates, so
                                    ' the neighbour scans can compare with plain equality instead
                                    ' of a tolerance.
                                    triangle42_6.Left = ctrl.Left + 30

                                    'le triangle se bloque de de mouvement
                                    triangle42_6.Enabled = False

                                    ' trg1 enables the two neighbour scans and the form for this
                                    ' attempt. It also keeps the left-side and below attempts from
                                    ' running.
                                    trg1 = 1

                                Else
                                    'on remet le triangle sur l'interface
                                    triangle42_6.Top = triangle42_1.Top
                                    ' The piece goes back to triangle42_1's spot. Exit Sub leaves
                                    ' every flag at 0, so neither a form nor the counter changes.
                                    triangle42_6.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This scan looks for a placed odd-suffix triangle exactly 30 px further right at the same
        ' Top, and checks its g side. Continuing the example above, that neighbour would sit at
        ' Left 260, Top 100.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle42_6.Left + 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                    ' Only colours 1 or 4 are accepted on a g side. A mismatch
                                    ' undoes the whole drop, including the snap already made.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's operand in row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        'on remet le triangle sur l'interface
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled here before going home.
                                        triangle42_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This scan looks for a placed triangle exactly 53 px above at the same Left and checks
        ' its b side. In the running example that is Left 230, Top 47. Only colours 2 or 4 pass.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle42_6.Top - 53 = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b becomes the neighbour's operand in row 3,
                                        ' paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        'on remet le triangle sur l'interface
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        triangle42_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'TRIANGLE SOMMET
        For h = 1 To 61
            ' This overlap scan covers the even-suffix names triangle1_2 through triangle61_6. If
            ' another placed piece sits at exactly the same Top and Left, the drop is undone. The
            ' name test excludes this piece, because it is in that list and is disabled once
            ' snapped. The scan runs after the flags were set, so a rejected overlap also skips
            ' the form and the counter.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
                                triangle42_6.Enabled = True
                                'on remet le triangle sur l'interface
                                triangle42_6.Top = triangle42_1.Top
                                triangle42_6.Left = triangle42_1.Left
                                triangle42_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on each accepted drop. The local
            ' variable has the same name as the type, and every label below is written on this
            ' same instance after Show.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' Timer2 is started and valide is set to "1" only on the three accepted-drop paths.
            Timer2.Enabled = True
            valide.Text = "1"


            ' Row 1 pairs the placed triangle's d number with chiffre1g. Addition keeps that
            ' order. An operation value outside 1 to 4 leaves the operand and sign labels
            ' untouched.
            If operation = 1 Then
                calculseul.chiffre1.Text = CStr(chiffre2d)
                calculseul.chiffre2.Text = CStr(chiffre1g)
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so the difference shown is never
                ' negative. Example: chiffre2d = 2 and chiffre1g = 3 displays 3 - 2. On a tie the
                ' else branch runs, and the text is the same either way.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = CStr(chiffre2d)
                    calculseul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul.chiffre1.Text = CStr(chiffre1g)
                    calculseul.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int yields 1
                ' or 2. For multiplication, the operand order is therefore a coin flip. Randomize
                ' reseeds from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = CStr(chiffre2d)
                    calculseul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul.chiffre1.Text = CStr(chiffre1g)
                    calculseul.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Example: chiffre2d = 7
                ' and chiffre1g = 3 displays 7 : 3.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = CStr(chiffre2d)
                    calculseul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul.chiffre1.Text = CStr(chiffre1g)
                    calculseul.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the side neighbour was found. It follows the same four
            ' rules as row 1, pairing chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = CStr(chiffre3g)
                    calculseul.chiffre4.Text = CStr(chiffre1d)
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = CStr(chiffre3g)
                        calculseul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul.chiffre3.Text = CStr(chiffre1d)
                        calculseul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = CStr(chiffre3g)
                        calculseul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul.chiffre3.Text = CStr(chiffre1d)
                        calculseul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = CStr(chiffre3g)
                        calculseul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul.chiffre3.Text = CStr(chiffre1d)
                        calculseul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the b number found above with chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = CStr(chiffre4b)
                    calculseul.chiffre6.Text = CStr(chiffre1h)
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = CStr(chiffre4b)
                        calculseul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculseul.chiffre5.Text = CStr(chiffre1h)
                        calculseul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = CStr(chiffre4b)
                        calculseul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculseul.chiffre5.Text = CStr(chiffre1h)
                        calculseul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = CStr(chiffre4b)
                        calculseul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculseul.chiffre5.Text = CStr(chiffre1h)
                        calculseul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' A row whose neighbour is missing shows "/" in both operands and in its result, and
            ' its result control is disabled.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing, which leaves a single
            ' operation on the form.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2.
            ' m3 to m6 get it only for rows that hold numbers. For example, nombrechiffre = 3
            ' writes "3 x".
            If chiffremultiple = 1 Then
                calculseul.m1.Text = CStr(nombrechiffre) + " " + "x"
                calculseul.m2.Text = CStr(nombrechiffre) + " " + "x"
                If trd1 = 1 Then
                    calculseul.m3.Text = CStr(nombrechiffre) + " " + "x"
                    calculseul.m4.Text = CStr(nombrechiffre) + " " + "x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = CStr(nombrechiffre) + " " + "x"
                    calculseul.m6.Text = CStr(nombrechiffre) + " " + "x"
                End If
            End If
        End If


        ' The left-side attempt runs only when the piece did not snap to the right of any placed
        ' triangle.
        If trg1 = 0 Then
            'TRIANGLES BRANCHES DROITES------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'TRIANGLE BASE
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This mirrors the first attempt, but the slot is 30 px left of
                                ' the placed triangle and that triangle's g side is checked.
                                ' Example: ctrl at Left 200, Top 100, and a release at Left 165,
                                ' Top 104. Then 165 - 170 = -5 and 104 - 100 = 4, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left - 30) <= 10 And triangle42_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only colours 1 or 4 are accepted on the g side, the same
                                    ' rule as the side neighbour check in the first attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g becomes the placed triangle's operand in row
                                        ' 1, paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        'le triangle se place sur l'emplacement droit de la pyramide
                                        triangle42_6.Top = ctrl.Top
                                        triangle42_6.Left = ctrl.Left - 30

                                        'le triangle se bloque de de mouvement
                                        triangle42_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only by this attempt; it is not read
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        'on remet le triangle sur l'interface
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the snapped spot, the side neighbour is the placed triangle exactly 30 px to
            ' the left. Its d side accepts colours 1 to 4, and its number goes into chiffre3d for
            ' row 2, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle42_6.Left - 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            'on remet le triangle sur l'interface
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same test above the piece as in the first attempt: a triangle exactly 53
            ' px higher at the same Left, with a b side of colour 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle42_6.Top - 53 = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            ' chiffre4b is shared with the first attempt. Only one
                                            ' attempt can reach its form on a given release, so
                                            ' the value cannot be mixed between them.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            'on remet le triangle sur l'interface
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'TRIANGLE SOMMET
            For h = 1 To 61
                ' This is the same overlap check as after the first attempt, now guarding the
                ' left-side snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
                                    triangle42_6.Enabled = True
                                    'on remet le triangle sur l'interface
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    triangle42_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the left-side snap. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The operand
            ' order rules per operation are the same as before.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul.chiffre1.Text = CStr(chiffre2g)
                    calculseul.chiffre2.Text = CStr(chiffre1d)
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 6 and chiffre1d = 7 displays 7 - 6, because the else
                    ' branch puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = CStr(chiffre2g)
                        calculseul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul.chiffre1.Text = CStr(chiffre1d)
                        calculseul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = CStr(chiffre2g)
                        calculseul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul.chiffre1.Text = CStr(chiffre1d)
                        calculseul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = CStr(chiffre2g)
                        calculseul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul.chiffre1.Text = CStr(chiffre1d)
                        calculseul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = CStr(chiffre3d)
                        calculseul.chiffre4.Text = CStr(chiffre1g)
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = CStr(chiffre3d)
                            calculseul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul.chiffre3.Text = CStr(chiffre1g)
                            calculseul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = CStr(chiffre3d)
                            calculseul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul.chiffre3.Text = CStr(chiffre1g)
                            calculseul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = CStr(chiffre3d)
                            calculseul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul.chiffre3.Text = CStr(chiffre1g)
                            calculseul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = CStr(chiffre4b)
                        calculseul.chiffre6.Text = CStr(chiffre1h)
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = CStr(chiffre4b)
                            calculseul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculseul.chiffre5.Text = CStr(chiffre1h)
                            calculseul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = CStr(chiffre4b)
                            calculseul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculseul.chiffre5.Text = CStr(chiffre1h)
                            calculseul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = CStr(chiffre4b)
                            calculseul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculseul.chiffre5.Text = CStr(chiffre1h)
                            calculseul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are marked with "/" and disabled, exactly as in the
                ' first attempt.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = CStr(nombrechiffre) + " " + "x"
                    calculseul.m2.Text = CStr(nombrechiffre) + " " + "x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = CStr(nombrechiffre) + " " + "x"
                        calculseul.m4.Text = CStr(nombrechiffre) + " " + "x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = CStr(nombrechiffre) + " " + "x"
                        calculseul.m6.Text = CStr(nombrechiffre) + " " + "x"
                    End If
                End If
            End If


        End If

        'TRIANGLE AU SOMMET 
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side snap worked. It targets the slot 53 px
            ' below a placed odd-suffix triangle and checks that triangle's b side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' Example: ctrl at Left 200, Top 100, and a release at Left 208,
                                ' Top 160. Then 160 - 100 - 53 = 7 and 208 - 200 = 8, both within
                                ' 10, so the piece snaps to Left 200, Top 153.
                                If triangle42_6.Top - ctrl.Top - 53 <= 10 And triangle42_6.Top - ctrl.Top - 53 >= -10 And triangle42_6.Left - ctrl.Left <= 10 And triangle42_6.Left - ctrl.Left >= -10 Then
                                    ' Only colours 2 or 4 are accepted on a b side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre2b becomes the operand of the triangle above in
                                        ' row 1, paired with chiffre1h.
                                        chiffre2b = chiffreb

                                        'le triangle se place en dessous de la pyramide
                                        triangle42_6.Top = ctrl.Top + 53
                                        triangle42_6.Left = ctrl.Left

                                        'le triangle se bloque de de mouvement
                                        triangle42_6.Enabled = False

                                        trg3 = 1
                                    Else
                                        'on remet le triangle sur l'interface
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping below, the left neighbour is the placed triangle exactly 30 px to the
            ' left. Its d side, colours 1 to 4, is read into chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle42_6.Left - 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'on remet le triangle sur l'interface
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is the placed triangle exactly 30 px to the right. Its g side,
            ' colours 1 or 4, is read into chiffre4g for row 3, and trh3 marks that it was found.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle42_6.Left + 30 = ctrl3.Left And triangle42_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            'on remet le triangle sur l'interface
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'TRIANGLE SOMMET
            For h = 1 To 61
                ' This is the same overlap check again, guarding the snap below a placed triangle.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
                                    triangle42_6.Enabled = True
                                    'on remet le triangle sur l'interface
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    triangle42_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the snap below. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul.chiffre1.Text = CStr(chiffre2b)
                    calculseul.chiffre2.Text = CStr(chiffre1h)
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 9 and chiffre1h = 7 displays 9 - 7 for subtraction, or
                    ' 9 : 7 for division.
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = CStr(chiffre2b)
                        calculseul.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculseul.chiffre1.Text = CStr(chiffre1h)
                        calculseul.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = CStr(chiffre2b)
                        calculseul.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculseul.chiffre1.Text = CStr(chiffre1h)
                        calculseul.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = CStr(chiffre2b)
                        calculseul.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculseul.chiffre1.Text = CStr(chiffre1h)
                        calculseul.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = CStr(chiffre3d)
                        calculseul.chiffre4.Text = CStr(chiffre1g)
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = CStr(chiffre3d)
                            calculseul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul.chiffre3.Text = CStr(chiffre1g)
                            calculseul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = CStr(chiffre3d)
                            calculseul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul.chiffre3.Text = CStr(chiffre1g)
                            calculseul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = CStr(chiffre3d)
                            calculseul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul.chiffre3.Text = CStr(chiffre1g)
                            calculseul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = CStr(chiffre4g)
                        calculseul.chiffre6.Text = CStr(chiffre1d)
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = CStr(chiffre4g)
                            calculseul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculseul.chiffre5.Text = CStr(chiffre1d)
                            calculseul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = CStr(chiffre4g)
                            calculseul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculseul.chiffre5.Text = CStr(chiffre1d)
                            calculseul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = CStr(chiffre4g)
                            calculseul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculseul.chiffre5.Text = CStr(chiffre1d)
                            calculseul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' As in the other attempts, a missing neighbour leaves its row marked "/" and its
                ' result control disabled.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ' These texts are written only when chiffremultiple is 1, and only for rows
                    ' that contain numbers.
                    calculseul.m1.Text = CStr(nombrechiffre) + " " + "x"
                    calculseul.m2.Text = CStr(nombrechiffre) + " " + "x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = CStr(nombrechiffre) + " " + "x"
                        calculseul.m4.Text = CStr(nombrechiffre) + " " + "x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = CStr(nombrechiffre) + " " + "x"
                        calculseul.m6.Text = CStr(nombrechiffre) + " " + "x"
                    End If
                End If
            End If
        End If

        ' This is also reached when no scan found a slot, for example after a release below the
        ' socle1 limit, since all three placement tests then fail.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            'le triangle se remet sur l'interface si le joueur choisi de raconpter un autre triangle
            triangle42_6.Top = triangle42_1.Top
            triangle42_6.Left = triangle42_1.Left
        End If


        ' The counter rises by one per accepted drop. Every rejection has already left through
        ' Exit Sub, and a release that snapped nowhere leaves all three flags at 0.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub

End Class
