' Handles the mouse release on the draggable piece triangle17_6 and tries to lock it against a
' piece already placed in Panel1, then opens a calculseul exercise window built from the numbers
' on the touching sides. It works through form-level fields shared with couleur_triangle and
' chiffrage: couleur1 or chiffre name a side, and couleur or chiffreg/chiffred/chiffreb carry the
' answer back. Three placements are tried in a fixed order: next to a piece on one side, then on
' the other side only if the first found nothing, then under a piece only if neither did. Each
' placement looks for further touching neighbours, refuses overlap, then fills the calculator. A
' piece that locks nowhere goes back to triangle17_1's spot, and a locked one increments the
' counter.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Menu
Imports System.Data.OleDb


Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over the piece. The trg/trd/trh flags and chiffre fields it
    ''' fills are form-level, so each call resets the flags before using them, and every rejection
    ''' path leaves with Exit Sub before any calculator is opened.
    ''' </summary>
    Private Sub triangle17_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_6.MouseUpEvent
        ' Right button (2): the piece is swapped back for triangle17_1, which is made visible and
        ' brought to the front. Nothing else in the handler runs, so no locking, calculator or
        ' counter change happens on a right-click.
        If e.button = 2 Then triangle17_6.Visible = False : triangle17_1.Visible = True : triangle17_1.BringToFront() : Exit Sub
        ' Left button (1) ends the drag state. Any other button still falls through to the locking
        ' logic below.
        If e.button = 1 Then _mouseDown = False
        ' trgN records that placement N (1, 2 or 3) snapped the piece. trdN and trhN record that a
        ' second and a third neighbour also matched for that placement. All nine must start at 0
        ' because they decide which calculator rows are filled and whether the counter moves.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' The piece's own numbers on its three sides (g, d and h) are fixed. They are the second
        ' operand in each calculator row below, paired with the number read from the touching side
        ' of the neighbour.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1h = 5

        'vérification en verrouillage pour le socle du 2D vers 1G
        For a = 1 To 61 Step 1
            ' Only names ending in _1, _3 or _5 are scanned here, for rows 1 to 61. The even
            ' suffixes are only used later, in the overlap check.
            For b = 1 To 5 Step 2
                ' Builds the control name to look for. For example a=3, b=5 gives "triangle3_5".
                triangle = "triangle" & a & "_" & b
                ' Controls are matched by name, so a name with no control in Panel1 simply finds
                ' nothing. A name that is present is examined once per pass.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that is already locked, because this
                        ' handler sets Enabled False on snap. The Top test only allows locking
                        ' while the piece sits higher than socle1's top by more than one triangle
                        ' height (triangle1_1.Height).
                        If ctrl.Enabled = False And triangle17_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 strips the 8-letter "triangle" prefix.
                            ' "triangle3_5" gives "3_5", so couleur1 becomes "coul3_5d", naming
                            ' the d side of that neighbour.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 set, and the test below
                            ' then reads couleur.
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels in each axis around the slot
                            ' 30 pixels to the right of the neighbour. Example: neighbour at Left
                            ' 200, Top 100, piece dropped at Left 237, Top 95; 237-230=7 and
                            ' 95-100=-5 are both within 10, so it snaps.
                            If triangle17_6.Top - ctrl.Top <= 10 And triangle17_6.Top - ctrl.Top >= -10 And triangle17_6.Left - (ctrl.Left + 30) <= 10 And triangle17_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's d side must carry code 2 or 4. Code 4 is
                                ' accepted in every side test in this handler; any other code
                                ' rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage, called with chiffre naming the same side, leaves
                                    ' the number in chiffred. It is kept as chiffre2d, the first
                                    ' operand of calculator row 1.
                                    chiffre2d = chiffred
                                    ' Aligns the piece exactly on the slot (200, 100 becomes 230,
                                    ' 100 in the example above). It then disables the piece, so
                                    ' later scans, in this handler or for other pieces, see it as
                                    ' locked.
                                    triangle17_6.Top = ctrl.Top : triangle17_6.Left = ctrl.Left + 30 : triangle17_6.Enabled = False
                                    trg1 = 1 ' lest trg vaut 1 soit le triangle g du triangle17_6 est emboité vers le triangle 1_1
                                Else
                                    ' Colour mismatch: the piece is sent back to triangle17_1's
                                    ' position and the whole handler stops, so no calculator opens
                                    ' and the counter is unchanged.
                                    triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '***************************vérification en verrouillage pour le 1D d'un triangle déja emboité
        If trg1 = 1 Then
            ' Runs only after a snap. It looks for a second locked piece touching the piece's
            ' other side, using exact coordinates because the piece is now aligned to the grid.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels to the right on the
                                ' same row. Its g side, named through couleur1 just above, is the
                                ' one tested.
                                If triangle17_6.Left + 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                    ' Accepts code 1 or 4 for a g side. A match stores chiffre3g
                                    ' and sets trd1, which enables calculator row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also unlocks the piece (Enabled = True)
                                        ' because it was already disabled by the snap above, and
                                        ' then aborts.
                                        triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '***************vérification en verrouillage pour le 1H d'un triangle déja emboité
        If trg1 = 1 Then
            ' Third neighbour, directly above: same Left and a Top 53 pixels smaller. The 53-pixel
            ' row offset is used wherever this handler relates a piece to the one above it.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact match only. Example: piece at Top 153, Left 230 pairs with
                                ' a locked piece at Top 100, Left 230.
                                If triangle17_6.Top - 53 = ctrl3.Top And triangle17_6.Left = ctrl3.Left Then
                                    ' A b side must carry code 3 or 4. A match stores chiffre4b
                                    ' and sets trh1 for calculator row 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '***************verrouillage sur le triangle 1_1 ci bouge
        For h = 1 To 61
            ' Overlap check over the even suffixes _2, _4 and _6. It refuses the placement if
            ' another locked piece already occupies exactly the same Top and Left.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since it is
                            ' disabled and its own name "triangle17_6" is one of the names
                            ' scanned.
                            If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                ' On overlap the piece is re-enabled and sent back to
                                ' triangle17_1's spot. The handler exits before any calculator
                                ' opens.
                                triangle17_6.Enabled = True : triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*************vérification en ouvrant une calculette
        If trg1 = 1 Then '*************************  verifายcation et empecher le 1d ou g ou h de se pposer sur une case encore jaune
            ' Each successful snap opens a new, non-modal calculseul window. The handler goes on
            ' filling its labels after Show and does not wait for an answer.
            Dim calculseul52 As New calculseul()
            calculseul52.Show()
            ' operation selects the exercise type: 1 add, 2 subtract, 3 multiply, 4 divide. Any
            ' other value leaves row 1's operands and sign as the form created them.
            If operation = 1 Then
                calculseul52.chiffre1.Text = chiffre2d : calculseul52.chiffre2.Text = chiffre1g : calculseul52.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d=3, chiffre1g=4
                ' gives "4 - 3" rather than "3 - 4", so the result is never negative. The same
                ' ordering is used for division.
                If chiffre2d > chiffre1g Then
                    calculseul52.chiffre1.Text = chiffre2d : calculseul52.chiffre2.Text = chiffre1g
                Else
                    calculseul52.chiffre1.Text = chiffre1g : calculseul52.chiffre2.Text = chiffre2d
                End If
                calculseul52.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0,1), so Int(2*Rnd()+1) is 1 or 2. The order of the two
                ' multiplication factors is therefore random each time.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul52.chiffre1.Text = chiffre2d : calculseul52.chiffre2.Text = chiffre1g
                Else
                    calculseul52.chiffre1.Text = chiffre1g : calculseul52.chiffre2.Text = chiffre2d
                End If
                calculseul52.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul52.chiffre1.Text = chiffre2d : calculseul52.chiffre2.Text = chiffre1g
                Else
                    calculseul52.chiffre1.Text = chiffre1g : calculseul52.chiffre2.Text = chiffre2d
                End If
                calculseul52.signe1.Text = ":"
            End If
            '************************vḗrification et empecher le 1d ou g ou h de se pposer sur une case encore jaune
            If trd1 = 1 Then
                ' Row 2 pairs the second neighbour's g number with the piece's own d number (2).
                ' It follows the same per-operation ordering rules as row 1.
                If operation = 1 Then
                    calculseul52.chiffre3.Text = chiffre3g : calculseul52.chiffre4.Text = chiffre1d : calculseul52.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul52.chiffre3.Text = chiffre3g : calculseul52.chiffre4.Text = chiffre1d
                    Else
                        calculseul52.chiffre3.Text = chiffre1d : calculseul52.chiffre4.Text = chiffre3g
                    End If
                    calculseul52.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul52.chiffre3.Text = chiffre3g : calculseul52.chiffre4.Text = chiffre1d
                    Else
                        calculseul52.chiffre3.Text = chiffre1d : calculseul52.chiffre4.Text = chiffre3g
                    End If
                    calculseul52.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul52.chiffre3.Text = chiffre3g : calculseul52.chiffre4.Text = chiffre1d
                    Else
                        calculseul52.chiffre3.Text = chiffre1d : calculseul52.chiffre4.Text = chiffre3g
                    End If
                    calculseul52.signe2.Text = ":"
                End If
            End If
            '***********************vḗrification et empecher le 1d ou g ou h de se pposer sur une case encore jaune
            If trh1 = 1 Then
                ' Row 3 pairs the upper neighbour's b number with the piece's own h number (5).
                If operation = 1 Then
                    calculseul52.chiffre5.Text = chiffre4b : calculseul52.chiffre6.Text = chiffre1h : calculseul52.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul52.chiffre5.Text = chiffre4b : calculseul52.chiffre6.Text = chiffre1h
                    Else
                        calculseul52.chiffre5.Text = chiffre1h : calculseul52.chiffre6.Text = chiffre4b
                    End If
                    calculseul52.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul52.chiffre5.Text = chiffre4b : calculseul52.chiffre6.Text = chiffre1h
                    Else
                        calculseul52.chiffre5.Text = chiffre1h : calculseul52.chiffre6.Text = chiffre4b
                    End If
                    calculseul52.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul52.chiffre5.Text = chiffre4b : calculseul52.chiffre6.Text = chiffre1h
                    Else
                        calculseul52.chiffre5.Text = chiffre1h : calculseul52.chiffre6.Text = chiffre4b
                    End If
                    calculseul52.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both operands and the result, and its
            ' result box is disabled.
            If trd1 = 0 Then
                calculseul52.chiffre3.Text = "/"
                calculseul52.chiffre4.Text = "/"
                calculseul52.resultat2.Text = "/"
                calculseul52.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul52.chiffre5.Text = "/"
                calculseul52.chiffre6.Text = "/"
                calculseul52.resultat3.Text = "/"
                calculseul52.resultat3.Enabled = False
            End If

            ' The total box is only usable when at least one of rows 2 or 3 is filled. With row 1
            ' alone it shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul52.total.Text = "/"
                calculseul52.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels m1 to m6 are prefixed
            ' with nombrechiffre followed by " x". Rows without a neighbour keep their m labels as
            ' they are.
            If chiffremultiple = 1 Then
                calculseul52.m1.Text = nombrechiffre & " x"
                calculseul52.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul52.m3.Text = nombrechiffre & " x"
                    calculseul52.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul52.m5.Text = nombrechiffre & " x"
                    calculseul52.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '*******************************************************************************************************************************fin
        'vérification en verrouillage pour le socle du 2G vers 1D
        If trg1 = 0 Then
            ' Second placement, tried only when the first found no slot within the window. The
            ' piece now goes 30 pixels to the left of a locked piece, against that piece's g side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same locking conditions as the first placement: the target must be
                            ' disabled, and the piece must be above socle1 by more than a triangle
                            ' height.
                            If ctrl.Enabled = False And triangle17_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window is plus or minus 10 pixels around ctrl.Left - 30.
                                ' Example: neighbour at Left 200, Top 100, drop at Left 175, Top
                                ' 104; 175-170=5 and 104-100=4 snap the piece to 170, 100.
                                If triangle17_6.Top - ctrl.Top <= 10 And triangle17_6.Top - ctrl.Top >= -10 And triangle17_6.Left - (ctrl.Left - 30) <= 10 And triangle17_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' Aligns and locks the piece. chiffre2g, the neighbour's g
                                        ' number, becomes row 1's first operand, paired with the
                                        ' piece's d number (2).
                                        triangle17_6.Top = ctrl.Top : triangle17_6.Left = ctrl.Left - 30 : triangle17_6.Enabled = False
                                        trg2 = 1 ' lest trg vaut 1 soit le triangle g du triangle17_6 est emboité vers le triangle 1_1
                                        ' gauche is set only by this placement, recording that the
                                        ' piece went to the left of its neighbour.
                                        gauche = 1
                                    Else
                                        triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '***************************verrouillage sur le triangle 1_1 ci bouge
            If trg2 = 1 Then
                ' Looks for a locked piece 30 pixels further left on the same row. It tests that
                ' piece's d side (codes 2 or 4), and a match feeds row 2 with chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' In the example above the piece sits at Left 170, so the
                                    ' second neighbour must be at exactly Left 140 and Top 100.
                                    If triangle17_6.Left - 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour, using the same 53-pixel rule and b-side codes as the first
            ' placement. A match fills chiffre4b and sets trh2.
            If trg2 = 1 Then
                '*****************************************verrouillage 1H pour triangle qui bouge encore
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' A mismatch at this point re-enables the already locked piece
                                    ' before returning it to triangle17_1's position.
                                    If triangle17_6.Top - 53 = ctrl3.Top And triangle17_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '***************verrouillage sur le triangle 1_1 ci bouge
            For h = 1 To 61
                ' Same overlap refusal as after the first placement, applied to the newly aligned
                ' left-hand position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                    triangle17_6.Enabled = True : triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*************vérification en ouvrant une calculette
            If trg2 = 1 Then '*************************  verifายcation et empecher le 1d ou g ou h de se pposer sur une case encore jaune
                ' The calculator for this placement: row 1 is chiffre2g against the piece's d
                ' number, row 2 is chiffre3d against its g number, and row 3 is chiffre4b against
                ' its h number.
                Dim calculseul53 As New calculseul()
                calculseul53.Show()
                ' Operation handling mirrors the first placement: larger value first for
                ' subtraction and division, random factor order for multiplication.
                If operation = 1 Then
                    calculseul53.chiffre1.Text = chiffre2g : calculseul53.chiffre2.Text = chiffre1d : calculseul53.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul53.chiffre1.Text = chiffre2g : calculseul53.chiffre2.Text = chiffre1d
                    Else
                        calculseul53.chiffre1.Text = chiffre1d : calculseul53.chiffre2.Text = chiffre2g
                    End If
                    calculseul53.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul53.chiffre1.Text = chiffre2g : calculseul53.chiffre2.Text = chiffre1d
                    Else
                        calculseul53.chiffre1.Text = chiffre1d : calculseul53.chiffre2.Text = chiffre2g
                    End If
                    calculseul53.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul53.chiffre1.Text = chiffre2g : calculseul53.chiffre2.Text = chiffre1d
                    Else
                        calculseul53.chiffre1.Text = chiffre1d : calculseul53.chiffre2.Text = chiffre2g
                    End If
                    calculseul53.signe1.Text = ":"
                End If
                '************************vḗrification et empecher le 1d ou g ou h de se pposer sur une case encore jaune
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' The second neighbour touches the piece's g side, so its d number is
                        ' paired with chiffre1g (4).
                        calculseul53.chiffre3.Text = chiffre3d : calculseul53.chiffre4.Text = chiffre1g : calculseul53.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul53.chiffre3.Text = chiffre3d : calculseul53.chiffre4.Text = chiffre1g
                        Else
                            calculseul53.chiffre3.Text = chiffre1g : calculseul53.chiffre4.Text = chiffre3d
                        End If
                        calculseul53.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul53.chiffre3.Text = chiffre3d : calculseul53.chiffre4.Text = chiffre1g
                        Else
                            calculseul53.chiffre3.Text = chiffre1g : calculseul53.chiffre4.Text = chiffre3d
                        End If
                        calculseul53.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul53.chiffre3.Text = chiffre3d : calculseul53.chiffre4.Text = chiffre1g
                        Else
                            calculseul53.chiffre3.Text = chiffre1g : calculseul53.chiffre4.Text = chiffre3d
                        End If
                        calculseul53.signe2.Text = ":"
                    End If
                End If
                '***********************vḗrification et empecher le 1d ou g ou h de se pposer sur une case encore jaune
                If trh2 = 1 Then
                    If operation = 1 Then
                        ' Row 3 reuses chiffre4b from the upper-neighbour scan of this placement,
                        ' paired with chiffre1h (5).
                        calculseul53.chiffre5.Text = chiffre4b : calculseul53.chiffre6.Text = chiffre1h : calculseul53.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul53.chiffre5.Text = chiffre4b : calculseul53.chiffre6.Text = chiffre1h
                        Else
                            calculseul53.chiffre5.Text = chiffre1h : calculseul53.chiffre6.Text = chiffre4b
                        End If
                        calculseul53.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul53.chiffre5.Text = chiffre4b : calculseul53.chiffre6.Text = chiffre1h
                        Else
                            calculseul53.chiffre5.Text = chiffre1h : calculseul53.chiffre6.Text = chiffre4b
                        End If
                        calculseul53.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul53.chiffre5.Text = chiffre4b : calculseul53.chiffre6.Text = chiffre1h
                        Else
                            calculseul53.chiffre5.Text = chiffre1h : calculseul53.chiffre6.Text = chiffre4b
                        End If
                        calculseul53.signe3.Text = ":"
                    End If
                End If
                ' Rows with no matching neighbour are blanked and disabled, exactly as for the
                ' first placement.
                If trd2 = 0 Then
                    calculseul53.chiffre3.Text = "/"
                    calculseul53.chiffre4.Text = "/"
                    calculseul53.resultat2.Text = "/"
                    calculseul53.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul53.chiffre5.Text = "/"
                    calculseul53.chiffre6.Text = "/"
                    calculseul53.resultat3.Text = "/"
                    calculseul53.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul53.total.Text = "/"
                    calculseul53.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul53.m1.Text = nombrechiffre & " x"
                    calculseul53.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul53.m3.Text = nombrechiffre & " x"
                        calculseul53.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul53.m5.Text = nombrechiffre & " x"
                        calculseul53.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'vérification en verrouillage pour le socle du 2H vers 1b 
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped. The piece goes
            ' directly below a locked piece, against that piece's b side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window is plus or minus 10 pixels around a point 53 pixels below
                                ' the neighbour. Example: neighbour at Top 100, Left 230, drop at
                                ' Top 160, Left 225; 160-100-53=7 and 225-230=-5, so it snaps.
                                If triangle17_6.Top - ctrl.Top - 53 <= 10 And triangle17_6.Top - ctrl.Top - 53 >= -10 And triangle17_6.Left - ctrl.Left <= 10 And triangle17_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' In the example the piece is aligned to Top 153, Left 230
                                        ' and locked. chiffre2b, the neighbour's b number, is
                                        ' paired with the piece's h number (5) in row 1.
                                        triangle17_6.Top = ctrl.Top + 53 : triangle17_6.Left = ctrl.Left : triangle17_6.Enabled = False
                                        trg3 = 1 ' lest trg vaut 1 soit le triangle g du triangle17_6 est emboité vers le triangle 1_1
                                    Else
                                        triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '******************triangle bouge***************************************************vverification du 1d et trg3 vaut 1 
            If trg3 = 1 Then
                ' Left-hand neighbour on the new row: exactly 30 pixels left and the same Top,
                ' tested on its d side. A match fills chiffre3d and sets trd3.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the piece at Left 230, Top 153, that neighbour must be
                                    ' at Left 200, Top 153.
                                    If triangle17_6.Left - 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' Right-hand neighbour exactly 30 pixels right, tested on its g side with codes 1
                ' or 4. A match fills chiffre4g and sets trh3, which drives row 3 here.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' In the same example the right-hand neighbour must be at Left
                                    ' 260, Top 153.
                                    If triangle17_6.Left + 30 = ctrl3.Left And triangle17_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '***************verrouillage sur le triangle 1_1 ci bouge
            For h = 1 To 61
                ' Overlap refusal for the position under the neighbour. It uses the same
                ' even-suffix scan and the same self-exclusion by name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                    triangle17_6.Enabled = True : triangle17_6.Top = triangle17_1.Top : triangle17_6.Left = triangle17_1.Left : triangle17_6.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*************vérification en ouvrant une calculette
            If trg3 = 1 Then
                ' Row 1 is chiffre2b against chiffre1h, row 2 is chiffre3d against chiffre1g, and
                ' row 3 is chiffre4g against chiffre1d. The side pairings differ from the two
                ' earlier placements.
                Dim calculseul54 As New calculseul()
                calculseul54.Show()
                If operation = 1 Then
                    ' Addition keeps the neighbour's number first. The other operations follow the
                    ' same ordering rules as before.
                    calculseul54.chiffre1.Text = chiffre2b : calculseul54.chiffre2.Text = chiffre1h : calculseul54.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul54.chiffre1.Text = chiffre2b : calculseul54.chiffre2.Text = chiffre1h
                    Else
                        calculseul54.chiffre1.Text = chiffre1h : calculseul54.chiffre2.Text = chiffre2b
                    End If
                    calculseul54.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul54.chiffre1.Text = chiffre2b : calculseul54.chiffre2.Text = chiffre1h
                    Else
                        calculseul54.chiffre1.Text = chiffre1h : calculseul54.chiffre2.Text = chiffre2b
                    End If
                    calculseul54.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul54.chiffre1.Text = chiffre2b : calculseul54.chiffre2.Text = chiffre1h
                    Else
                        calculseul54.chiffre1.Text = chiffre1h : calculseul54.chiffre2.Text = chiffre2b
                    End If
                    calculseul54.signe1.Text = ":"
                End If
                '************************vḗrification et empecher le 1d ou g ou h de se pposer sur une case encore jaune
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' The left neighbour touches the piece's g side, so its d number is paired
                        ' with 4.
                        calculseul54.chiffre3.Text = chiffre3d : calculseul54.chiffre4.Text = chiffre1g : calculseul54.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul54.chiffre3.Text = chiffre3d : calculseul54.chiffre4.Text = chiffre1g
                        Else
                            calculseul54.chiffre3.Text = chiffre1g : calculseul54.chiffre4.Text = chiffre3d
                        End If
                        calculseul54.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul54.chiffre3.Text = chiffre3d : calculseul54.chiffre4.Text = chiffre1g
                        Else
                            calculseul54.chiffre3.Text = chiffre1g : calculseul54.chiffre4.Text = chiffre3d
                        End If
                        calculseul54.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul54.chiffre3.Text = chiffre3d : calculseul54.chiffre4.Text = chiffre1g
                        Else
                            calculseul54.chiffre3.Text = chiffre1g : calculseul54.chiffre4.Text = chiffre3d
                        End If
                        calculseul54.signe2.Text = ":"
                    End If
                End If
                '***********************vḗrification et empecher le 1d ou g ou h de se pposer sur une case encore jaune
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' The right neighbour touches the piece's d side, so its g number is
                        ' paired with 2.
                        calculseul54.chiffre5.Text = chiffre4g : calculseul54.chiffre6.Text = chiffre1d : calculseul54.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul54.chiffre5.Text = chiffre4g : calculseul54.chiffre6.Text = chiffre1d
                        Else
                            calculseul54.chiffre5.Text = chiffre1d : calculseul54.chiffre6.Text = chiffre4g
                        End If
                        calculseul54.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul54.chiffre5.Text = chiffre4g : calculseul54.chiffre6.Text = chiffre1d
                        Else
                            calculseul54.chiffre5.Text = chiffre1d : calculseul54.chiffre6.Text = chiffre4g
                        End If
                        calculseul54.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul54.chiffre5.Text = chiffre4g : calculseul54.chiffre6.Text = chiffre1d
                        Else
                            calculseul54.chiffre5.Text = chiffre1d : calculseul54.chiffre6.Text = chiffre4g
                        End If
                        calculseul54.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and disabled, and the total is disabled when only row
                ' 1 is filled.
                If trd3 = 0 Then
                    calculseul54.chiffre3.Text = "/"
                    calculseul54.chiffre4.Text = "/"
                    calculseul54.resultat2.Text = "/"
                    calculseul54.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul54.chiffre5.Text = "/"
                    calculseul54.chiffre6.Text = "/"
                    calculseul54.resultat3.Text = "/"
                    calculseul54.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul54.total.Text = "/"
                    calculseul54.total.Enabled = False
                End If
                ' The nombrechiffre prefix is applied to row 1 and to whichever neighbour rows
                ' matched.
                If chiffremultiple = 1 Then
                    calculseul54.m1.Text = nombrechiffre & " x"
                    calculseul54.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul54.m3.Text = nombrechiffre & " x"
                        calculseul54.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul54.m5.Text = nombrechiffre & " x"
                        calculseul54.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '******************************************* Verification si l'on a un déplacement ou non monange
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement snapped: the piece is returned to triangle17_1's position whatever its
            ' colour or number checks were. It is not disabled, so it can be dragged again.
            triangle17_6.Top = triangle17_1.Top
            triangle17_6.Left = triangle17_1.Left
        End If
        'ajout du calul compteur iri
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' One successful placement adds exactly one to compteurtriangle, however many
            ' neighbour rows matched. The total is shown in compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
