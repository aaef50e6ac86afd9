' Handles the release of the draggable piece triangle25_4 over Panel1. A right click swaps it for
' triangle25_5, and a left release tries to snap it beside a disabled triangle. Three placements
' are tried in turn: 30 px right of a target, 30 px left of it, then 53 px below it. Each
' placement needs a colour from couleur_triangle that fits the touched side, then looks for more
' neighbours and reads their values through chiffrage. An even-numbered triangle already at the
' spot cancels the drop. A success opens a filled calculseul window and raises the counter.
Option Explicit On
Option Strict On
Imports Microsoft.VisualBasic

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works entirely through state declared outside this method, which each release overwrites:
    ''' the tr* flags, the chiffre* values, the couleur, couleur1 and chiffre keys, and the loop
    ''' variables a to i and ctrl to ctrl4. Every rejection by colour or by an occupied spot leaves
    ''' through Exit Sub before the calculseul window and the counter are reached. So a refused drop
    ''' never opens a window or changes compteurtriangle.
    ''' </summary>
    Private Sub triangle25_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_4.MouseUpEvent
        ' An Exit Sub follows the swap, so a right click does not run the placement search below.
        If e.button = 2 Then 'clic droit

            ' Hides this piece and shows triangle25_5 on top in its place. Nothing here moves
            ' triangle25_5, so it appears wherever it already was.
            triangle25_4.Visible = False
            triangle25_5.Visible = True
            triangle25_5.BringToFront()
            Exit Sub

        End If

        ' Only button 1 clears _mouseDown. Any button other than 2 still goes on to the placement
        ' search below.
        If e.button = 1 Then 'relacher le clic gauche
            _mouseDown = False
        End If

        ' These flags are reset on every release, so a previous drop cannot leave rows filled in
        ' this drop's window. The suffix 1, 2 or 3 names the case: right of a target, left of it,
        ' or below it. g marks the main snap, while d and h mark the two extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values of the piece's own three sides. Each calculseul row pairs one of
        ' them with the value read from the side it touches. For example, in the right-of case,
        ' row 1 pairs chiffre2d with 4, and rows 2 and 3 pair their neighbours with 9.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 9

        'recherche si le triangle 25 est posé a droite

        'recherche d'abord sous le triangle 25 bleu

        For a = 1 To 61

            ' Only odd suffixes (_1, _3, _5) are tried as snap targets. The even suffixes are
            ' checked further down, and only as occupants of the final spot.
            For b = 1 To 5 Step 2

                ' Builds a name such as triangle12_3, giving 61 × 3 candidate names in all. A name
                ' with no control of that name simply matches nothing in the scan below.
                triangle = "triangle" & a & "_" & b

                ' Each generated name scans the whole Panel1.Controls collection and matches by
                ' Name. The loops keep running after a hit, so later candidates are tested against
                ' the piece's new, snapped position.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled triangles count as placed targets. The piece must also sit
                        ' above socle1 by at least the height of triangle1_1. For example, with
                        ' socle1.Top at 500 and a height of 50, the piece's Top must be less than
                        ' 450.
                        If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-character prefix "triangle", and a
                            ' length of 12 covers any suffix up to "61_5". So triangle7_3 gives
                            ' the key coul7_3d, and the final letter selects which side of the
                            ' target is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, which takes its input from
                            ' couleur1. The call runs for each disabled candidate before the
                            ' distance test, so couleur belongs to the candidate just named.
                            couleur_triangle()

                            ' Tests a ±10 px box around the spot 30 px right of the target at the
                            ' same Top. For example, a target at Left 200, Top 100 and a piece at
                            ' Left 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5. Both are
                            ' inside the box, so the piece snaps.
                            If triangle25_4.Top - ctrl.Top <= 10 And triangle25_4.Top - ctrl.Top >= -10 And triangle25_4.Left - (ctrl.Left + 30) <= 10 And triangle25_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' The target's d side must show colour 3 or 4. Colour 4 is
                                ' accepted on every side tested in this handler.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage takes its key from chiffre, and its result is read
                                    ' from chiffred. The key is the same as couleur1, so the
                                    ' colour and the value come from the same side of the same
                                    ' triangle.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour searches
                                    ' below use strict equality instead of a tolerance.
                                    triangle25_4.Top = ctrl.Top
                                    triangle25_4.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state the searches
                                    ' use to recognise placed triangles.
                                    triangle25_4.Enabled = False
                                    ' Setting trg1 to 1 also blocks the left-of and below cases,
                                    ' because those run only while trg1 is still 0.
                                    trg1 = 1 'si le triangle 25 est posé sur un triangle
                                Else
                                    ' A near target with the wrong colour rejects the drop. The
                                    ' handler then ends before the occupant check, the window and
                                    ' the counter.
                                    triangle25_4.Top = triangle25_1.Top 'replace initialement le triangle 25 couleur
                                    triangle25_4.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next

        Next

        ' Looks for a disabled triangle exactly 30 px further right at the same Top. Its g side
        ' must show colour 2 or 4.
        If trg1 = 1 Then 'si le triangle 25 est posé sur un triangle, recherche s'il y a un triangle à sa gauche

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    ' The same odd-suffix name range as the snap search is reused, so only odd
                    ' triangles can be extra neighbours.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The key ends in g because this neighbour touches the piece with
                                ' its g side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' This exact equality depends on the coordinates set by the snap
                                ' above. A piece that never snapped has trg1 = 0 and never reaches
                                ' this test.
                                If triangle25_4.Left + 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then

                                    ' Colour 2 or 4 accepts this neighbour, and its value goes to
                                    ' chiffre3g for row 2.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 decides whether row 2 of the window gets operands
                                        ' or shows "/".
                                        trd1 = 1 'si le triangle 25 est posé sur un triangle
                                    Else
                                        ' A neighbour with the wrong colour rejects the whole
                                        ' drop. The piece goes back to triangle25_1's position and
                                        ' is re-enabled so it can be dragged again.
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' Looks for a disabled triangle 53 px higher, with a smaller Top, at the same Left. Its b
        ' side must show colour 1 or 4, and its value fills row 3 through chiffre4b.
        If trg1 = 1 Then 'si le triangle 25 est posé sur un triangle, recherche s'il y a un triangle en bas

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, a piece snapped at Top 153 matches a triangle at
                                ' Top 100 with the same Left.
                                If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        ' trh1 decides whether row 3 of the window is filled or
                                        ' shown as "/".
                                        trh1 = 1 'si le triangle 25 est posé sur un triangle
                                    Else
                                        ' Same rejection as for the right-hand neighbour: back to
                                        ' triangle25_1's position, enabled, and no window.
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If

        'recherche la place du triangle du parapluie
        'operation de gauche du calculseul

        For h = 1 To 61

            ' Even-suffixed triangles (_2, _4, _6) are checked here as occupants. If a disabled
            ' one already sits at exactly the piece's position, the drop is refused. This check
            ' runs whether or not a snap happened.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle25_4 is itself in this name range (h = 25, i = 4) and is
                            ' disabled after a snap. Without the name test, the piece would always
                            ' match its own position and be rejected.
                            If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then

                                ' Refuses the drop and returns the piece, enabled, to
                                ' triangle25_1's position. The flags already set for this drop
                                ' produce no window and no count, because the exit comes first.
                                triangle25_4.Enabled = True

                                triangle25_4.Top = triangle25_1.Top
                                triangle25_4.Left = triangle25_1.Left
                                triangle25_4.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If

                Next

            Next

        Next

        'ouverture de la fenetre de calculseul

        If trg1 = 1 Then

            ' A new calculseul window is created and shown on every accepted drop. Its operand,
            ' sign, result, total and m labels are filled after Show.
            Dim c1g As New calculseul()
            c1g.Show()

            ' operation selects the same arithmetic for every filled row: 1 shows "+", 2 "-", 3
            ' "x" and 4 ":". Any other value leaves the operands and signs of the rows as the
            ' window created them.
            If operation = 1 Then

                c1g.chiffre1.Text = CStr(chiffre2d) 'calcul du triangle a gauche en premier
                c1g.chiffre2.Text = CStr(chiffre1g)
                c1g.signe1.Text = "+"

            Else

                If operation = 2 Then

                    ' Puts the larger operand first. For example, chiffre2d = 3 against chiffre1g
                    ' = 4 shows 4 − 3, not 3 − 4. Equal values take the Else branch, which shows
                    ' the same digits.
                    If chiffre2d > chiffre1g Then 'calcul du triangle a gauche en premier
                        c1g.chiffre1.Text = CStr(chiffre2d)
                        c1g.chiffre2.Text = CStr(chiffre1g)
                    Else
                        c1g.chiffre1.Text = CStr(chiffre1g)
                        c1g.chiffre2.Text = CStr(chiffre2d)
                    End If
                    c1g.signe1.Text = "-"

                Else

                    If operation = 3 Then

                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int
                        ' gives 1 or 2. mul only decides the order of the two operands shown.
                        ' Randomize reseeds from the system timer each time.
                        mul = CInt(Int((2 * Rnd()) + 1)) '>>>>1 et 2>>>

                        If mul = 1 Then

                            c1g.chiffre1.Text = CStr(chiffre2d) 'calcul du triangle a gauche en premier
                            c1g.chiffre2.Text = CStr(chiffre1g)
                        Else
                            c1g.chiffre1.Text = CStr(chiffre1g)
                            c1g.chiffre2.Text = CStr(chiffre2d)
                        End If
                        c1g.signe1.Text = "x"

                    Else

                        If operation = 4 Then

                            ' Also puts the larger value first. For example, 9 and 3 show 9 : 3.
                            If chiffre2d > chiffre1g Then 'calcul du triangle a gauche en premier
                                c1g.chiffre1.Text = CStr(chiffre2d)
                                c1g.chiffre2.Text = CStr(chiffre1g)
                            Else
                                c1g.chiffre1.Text = CStr(chiffre1g)
                                c1g.chiffre2.Text = CStr(chiffre2d)
                            End If
                            c1g.signe1.Text = ":"

                        End If

                    End If

                End If

            End If

            ' Row 2 pairs chiffre3g from the right-hand neighbour with the piece's chiffre1d (9).
            ' Each operation follows the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    c1g.chiffre3.Text = CStr(chiffre3g)
                    c1g.chiffre4.Text = CStr(chiffre1d)
                    c1g.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            c1g.chiffre3.Text = CStr(chiffre3g)
                            c1g.chiffre4.Text = CStr(chiffre1d)
                        Else
                            c1g.chiffre3.Text = CStr(chiffre1d)
                            c1g.chiffre4.Text = CStr(chiffre3g)
                        End If
                        c1g.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = CInt(Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                c1g.chiffre3.Text = CStr(chiffre3g)
                                c1g.chiffre4.Text = CStr(chiffre1d)
                            Else
                                c1g.chiffre3.Text = CStr(chiffre1d)
                                c1g.chiffre4.Text = CStr(chiffre3g)
                            End If
                            c1g.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    c1g.chiffre3.Text = CStr(chiffre3g)
                                    c1g.chiffre4.Text = CStr(chiffre1d)
                                Else
                                    c1g.chiffre3.Text = CStr(chiffre1d)
                                    c1g.chiffre4.Text = CStr(chiffre3g)
                                End If
                                c1g.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Row 3 pairs chiffre4b from the higher neighbour with chiffre1h (9), using the same
            ' rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    c1g.chiffre5.Text = CStr(chiffre4b)
                    c1g.chiffre6.Text = CStr(chiffre1h)
                    c1g.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c1g.chiffre5.Text = CStr(chiffre4b)
                            c1g.chiffre6.Text = CStr(chiffre1h)
                        Else
                            c1g.chiffre5.Text = CStr(chiffre1h)
                            c1g.chiffre6.Text = CStr(chiffre4b)
                        End If
                        c1g.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = CInt(Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                c1g.chiffre5.Text = CStr(chiffre4b)
                                c1g.chiffre6.Text = CStr(chiffre1h)
                            Else
                                c1g.chiffre5.Text = CStr(chiffre1h)
                                c1g.chiffre6.Text = CStr(chiffre4b)
                            End If
                            c1g.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    c1g.chiffre5.Text = CStr(chiffre4b)
                                    c1g.chiffre6.Text = CStr(chiffre1h)
                                Else
                                    c1g.chiffre5.Text = CStr(chiffre1h)
                                    c1g.chiffre6.Text = CStr(chiffre4b)
                                End If
                                c1g.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A missing neighbour shows "/" in its operands and result, and its result box is
            ' disabled. This way, only the sides that touch get an answer field.
            If trd1 = 0 Then
                c1g.chiffre3.Text = "/"
                c1g.chiffre4.Text = "/"
                c1g.resultat2.Text = "/"
                c1g.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c1g.chiffre5.Text = "/"
                c1g.chiffre6.Text = "/"
                c1g.resultat3.Text = "/"
                c1g.resultat3.Enabled = False
            End If
            ' The total is disabled only when rows 2 and 3 are both empty. One extra row is enough
            ' to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                c1g.total.Text = "/"
                c1g.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets a label showing
            ' nombrechiffre followed by " x". m1 and m2 are always set here, because row 1 exists
            ' whenever trg1 is 1.
            If chiffremultiple = 1 Then
                c1g.m1.Text = CStr(nombrechiffre) & " x"
                c1g.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    c1g.m3.Text = CStr(nombrechiffre) & " x"
                    c1g.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    c1g.m5.Text = CStr(nombrechiffre) & " x"
                    c1g.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If

        End If
        ' The left-of case, tried only when no right-of snap happened. It mirrors the first case
        ' with a −30 offset and the sides swapped: the target's g side must show 2 or 4.
        If trg1 = 0 Then 'CAS OU LE TRIANGLE N 'EST PAS A GAUCHE
            'recherche d'abord sous le triangle 25 bleu
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Uses the same placed-target test and height limit above socle1 as
                            ' the first case.
                            If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The key ends in g because the piece now touches the target's
                                ' other side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The spot is 30 px left of the target. For example, a target at
                                ' Left 200 accepts a piece Left from 160 to 180, with its Top
                                ' within 10 px of the target's Top.
                                If triangle25_4.Top - ctrl.Top <= 10 And triangle25_4.Top - ctrl.Top >= -10 And triangle25_4.Left - (ctrl.Left - 30) <= 10 And triangle25_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_4.Top = ctrl.Top
                                        ' The piece snaps exactly 30 px left of the target, at its
                                        ' Top, and is marked placed by being disabled.
                                        triangle25_4.Left = ctrl.Left - 30
                                        triangle25_4.Enabled = False
                                        trg2 = 1 'si le triangle 25 est posé sur un triangle
                                        ' gauche is set only in this case and is not read anywhere
                                        ' in this method.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch here ends the handler, so the below
                                        ' case is never tried after it.
                                        triangle25_4.Top = triangle25_1.Top 'replace initialement le triangle 25 couleur
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Looks for a neighbour exactly 30 px to the left at the same Top. Its d side must
            ' show 3 or 4, and its value goes to chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle25_4.Left - 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1 'si le triangle 25 est posé sur un triangle
                                        Else
                                            ' A neighbour with the wrong colour rejects the drop
                                            ' and returns the piece, enabled, to triangle25_1's
                                            ' position.
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            ' This is the same 53-px-higher check as in the first case. Colour 1 or 4 fills
            ' chiffre4b and sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1 'si le triangle 25 est posé sur un triangle
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            'recherche la place du triangle du parapluie
            'operation de gauche du calculseul

            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' The occupant check repeats for this case's snapped position.
                                ' Again, the name test keeps the piece from matching itself.
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then

                                    triangle25_4.Enabled = True

                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Rows in this case pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. The ordering rules per operation are the same as in the
            ' first case.
            If trg2 = 1 Then

                Dim c1d As New calculseul()
                c1d.Show()

                If operation = 1 Then

                    c1d.chiffre1.Text = CStr(chiffre2g) 'calcul du triangle a gauche en premier
                    c1d.chiffre2.Text = CStr(chiffre1d)
                    c1d.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            c1d.chiffre1.Text = CStr(chiffre2g)
                            c1d.chiffre2.Text = CStr(chiffre1d)
                        Else
                            c1d.chiffre1.Text = CStr(chiffre1d)
                            c1d.chiffre2.Text = CStr(chiffre2g)
                        End If
                        c1d.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same 1-or-2 draw as above; it only picks which operand is shown
                            ' first.
                            mul = CInt(Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                c1d.chiffre1.Text = CStr(chiffre2g)
                                c1d.chiffre2.Text = CStr(chiffre1d)
                            Else
                                c1d.chiffre1.Text = CStr(chiffre1d)
                                c1d.chiffre2.Text = CStr(chiffre2g)
                            End If
                            c1d.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    c1d.chiffre1.Text = CStr(chiffre2g)
                                    c1d.chiffre2.Text = CStr(chiffre1d)
                                Else
                                    c1d.chiffre1.Text = CStr(chiffre1d)
                                    c1d.chiffre2.Text = CStr(chiffre2g)
                                End If
                                c1d.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 uses the left neighbour's d value against chiffre1g (4).
                If trd2 = 1 Then
                    'afficher les triangles superieurs a droite
                    If operation = 1 Then
                        c1d.chiffre3.Text = CStr(chiffre3d)
                        c1d.chiffre4.Text = CStr(chiffre1g)
                        c1d.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                c1d.chiffre3.Text = CStr(chiffre3d)
                                c1d.chiffre4.Text = CStr(chiffre1g)
                            Else
                                c1d.chiffre3.Text = CStr(chiffre1g)
                                c1d.chiffre4.Text = CStr(chiffre3d)
                            End If
                            c1d.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = CInt(Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    c1d.chiffre3.Text = CStr(chiffre3d)
                                    c1d.chiffre4.Text = CStr(chiffre1g)
                                Else
                                    c1d.chiffre3.Text = CStr(chiffre1g)
                                    c1d.chiffre4.Text = CStr(chiffre3d)
                                End If
                                c1d.signe2.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        c1d.chiffre3.Text = CStr(chiffre3d)
                                        c1d.chiffre4.Text = CStr(chiffre1g)
                                    Else
                                        c1d.chiffre3.Text = CStr(chiffre1g)
                                        c1d.chiffre4.Text = CStr(chiffre3d)
                                    End If
                                    c1d.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 is filled exactly as in the first case, from the triangle 53 px higher.
                If trh2 = 1 Then
                    If operation = 1 Then
                        c1d.chiffre5.Text = CStr(chiffre4b)
                        c1d.chiffre6.Text = CStr(chiffre1h)
                        c1d.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                c1d.chiffre5.Text = CStr(chiffre4b)
                                c1d.chiffre6.Text = CStr(chiffre1h)
                            Else
                                c1d.chiffre5.Text = CStr(chiffre1h)
                                c1d.chiffre6.Text = CStr(chiffre4b)
                            End If
                            c1d.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = CInt(Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    c1d.chiffre5.Text = CStr(chiffre4b)
                                    c1d.chiffre6.Text = CStr(chiffre1h)
                                Else
                                    c1d.chiffre5.Text = CStr(chiffre1h)
                                    c1d.chiffre6.Text = CStr(chiffre4b)
                                End If
                                c1d.signe3.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre4b > chiffre1h Then
                                        c1d.chiffre5.Text = CStr(chiffre4b)
                                        c1d.chiffre6.Text = CStr(chiffre1h)
                                    Else
                                        c1d.chiffre5.Text = CStr(chiffre1h)
                                        c1d.chiffre6.Text = CStr(chiffre4b)
                                    End If
                                    c1d.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Empty rows get "/" and a disabled result box. The total is disabled only when
                ' both extra rows are empty.
                If trd2 = 0 Then
                    c1d.chiffre3.Text = "/"
                    c1d.chiffre4.Text = "/"
                    c1d.resultat2.Text = "/"
                    c1d.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c1d.chiffre5.Text = "/"
                    c1d.chiffre6.Text = "/"
                    c1d.resultat3.Text = "/"
                    c1d.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c1d.total.Text = "/"
                    c1d.total.Enabled = False
                End If
                ' The " x" prefix labels follow the same rules as in the first case, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    c1d.m1.Text = CStr(nombrechiffre) & " x"
                    c1d.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        c1d.m3.Text = CStr(nombrechiffre) & " x"
                        c1d.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        c1d.m5.Text = CStr(nombrechiffre) & " x"
                        c1d.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' The below case, tried only when neither side snap happened. The piece must sit about 53
        ' px under a target, and the target's b side (colour 1 or 4) gives chiffre2b.
        If trg1 = 0 And trg2 = 0 Then 'CAS OU LE TRIANGLE EST EN BAS
            'recherche d'abord sous le triangle 25 bleu
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' For example, a target at Top 100, Left 200 and a piece at Top
                                ' 160, Left 195 give 160 − 100 − 53 = 7 and −5. Both are within
                                ' tolerance, so the piece snaps to Top 153, Left 200.
                                If triangle25_4.Top - ctrl.Top - 53 <= 10 And triangle25_4.Top - ctrl.Top - 53 >= -10 And triangle25_4.Left - ctrl.Left <= 10 And triangle25_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle25_4.Top = ctrl.Top + 53
                                        triangle25_4.Left = ctrl.Left
                                        triangle25_4.Enabled = False
                                        ' trg3 = 1 is the last way a drop can be accepted. If all
                                        ' three g flags stay 0, the piece is sent back at the end.
                                        trg3 = 1 'si le triangle 25 est posé sur un triangle
                                    Else
                                        triangle25_4.Top = triangle25_1.Top 'replace initialement le triangle 25 couleur
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' The neighbours in this case share the snapped piece's Top. The first is 30 px left,
            ' read on its d side (colour 3 or 4, into chiffre3d).
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle25_4.Left - 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1 'si le triangle 25 est posé sur un triangle
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            ' The second neighbour sits 30 px right at the same Top, read on its g side (colour 2
            ' or 4, into chiffre4g). There is no 53-px-higher search in this case.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle25_4.Left + 30 = ctrl3.Left And triangle25_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1 'si le triangle 25 est posé sur un triangle
                                        Else
                                            ' A mismatching neighbour rejects the drop, just as in
                                            ' the other cases.
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            'recherche la place du triangle du parapluie
            'operation de gauche du calculseul
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The same occupant test, with its name exclusion, is applied to
                                ' the below-case position.
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                    triangle25_4.Enabled = True
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows here pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d. The operation handling matches the other two windows.
            If trg3 = 1 Then

                Dim c1b As New calculseul()
                c1b.Show() 'ouvre calculseul c1b

                If operation = 1 Then 'affichage du calculseul c1b

                    c1b.chiffre1.Text = CStr(chiffre2b)
                    c1b.chiffre2.Text = CStr(chiffre1h)
                    c1b.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            c1b.chiffre1.Text = CStr(chiffre2b)
                            c1b.chiffre2.Text = CStr(chiffre1h)
                        Else
                            c1b.chiffre1.Text = CStr(chiffre1h)
                            c1b.chiffre2.Text = CStr(chiffre2b)
                        End If
                        c1b.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same random draw of 1 or 2, used only to order the operands.
                            mul = CInt(Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                c1b.chiffre1.Text = CStr(chiffre2b)
                                c1b.chiffre2.Text = CStr(chiffre1h)
                            Else
                                c1b.chiffre1.Text = CStr(chiffre1h)
                                c1b.chiffre2.Text = CStr(chiffre2b)
                            End If
                            c1b.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    c1b.chiffre1.Text = CStr(chiffre2b)
                                    c1b.chiffre2.Text = CStr(chiffre1h)
                                Else
                                    c1b.chiffre1.Text = CStr(chiffre1h)
                                    c1b.chiffre2.Text = CStr(chiffre2b)
                                End If
                                c1b.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 uses the left neighbour's d value against the piece's 4.
                If trd3 = 1 Then
                    If operation = 1 Then
                        c1b.chiffre3.Text = CStr(chiffre3d)
                        c1b.chiffre4.Text = CStr(chiffre1g)
                        c1b.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                c1b.chiffre3.Text = CStr(chiffre3d)
                                c1b.chiffre4.Text = CStr(chiffre1g)
                            Else
                                c1b.chiffre3.Text = CStr(chiffre1g)
                                c1b.chiffre4.Text = CStr(chiffre3d)
                            End If
                            c1b.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = CInt(Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    c1b.chiffre3.Text = CStr(chiffre3d)
                                    c1b.chiffre4.Text = CStr(chiffre1g)
                                Else
                                    c1b.chiffre3.Text = CStr(chiffre1g)
                                    c1b.chiffre4.Text = CStr(chiffre3d)
                                End If
                                c1b.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        c1b.chiffre3.Text = CStr(chiffre3d)
                                        c1b.chiffre4.Text = CStr(chiffre1g)
                                    Else
                                        c1b.chiffre3.Text = CStr(chiffre1g)
                                        c1b.chiffre4.Text = CStr(chiffre3d)
                                    End If
                                    c1b.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 uses the right neighbour's g value against the piece's chiffre1d (9).
                If trh3 = 1 Then
                    If operation = 1 Then
                        c1b.chiffre5.Text = CStr(chiffre4g)
                        c1b.chiffre6.Text = CStr(chiffre1d)
                        c1b.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                c1b.chiffre5.Text = CStr(chiffre4g)
                                c1b.chiffre6.Text = CStr(chiffre1d)
                            Else
                                c1b.chiffre5.Text = CStr(chiffre1d)
                                c1b.chiffre6.Text = CStr(chiffre4g)
                            End If
                            c1b.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = CInt(Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    c1b.chiffre5.Text = CStr(chiffre4g)
                                    c1b.chiffre6.Text = CStr(chiffre1d)
                                Else
                                    c1b.chiffre5.Text = CStr(chiffre1d)
                                    c1b.chiffre6.Text = CStr(chiffre4g)
                                End If
                                c1b.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        c1b.chiffre5.Text = CStr(chiffre4g)
                                        c1b.chiffre6.Text = CStr(chiffre1d)
                                    Else
                                        c1b.chiffre5.Text = CStr(chiffre1d)
                                        c1b.chiffre6.Text = CStr(chiffre4g)
                                    End If
                                    c1b.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Absent neighbours blank their row with "/" and disable its result box, and the
                ' total is disabled if both are absent.
                If trd3 = 0 Then
                    c1b.chiffre3.Text = "/"
                    c1b.chiffre4.Text = "/"
                    c1b.resultat2.Text = "/"
                    c1b.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c1b.chiffre5.Text = "/"
                    c1b.chiffre6.Text = "/"
                    c1b.resultat3.Text = "/"
                    c1b.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c1b.total.Text = "/"
                    c1b.total.Enabled = False
                End If
                ' The prefix labels for rows 2 and 3 are written only for neighbours that were
                ' found.
                If chiffremultiple = 1 Then
                    c1b.m1.Text = CStr(nombrechiffre) & " x"
                    c1b.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        c1b.m3.Text = CStr(nombrechiffre) & " x"
                        c1b.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        c1b.m5.Text = CStr(nombrechiffre) & " x"
                        c1b.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' The drop found no target at all, either too far from every placed triangle or too close
        ' to socle1. Colour and occupant rejections have already returned, so only these drops
        ' reach this reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'le triangle couleur n'est pas posé sur un triangle
            triangle25_4.Top = triangle25_1.Top
            triangle25_4.Left = triangle25_1.Left
        End If

        ' Only an accepted placement arrives here with a flag set. Each accepted drop adds exactly
        ' one to compteurtriangle, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then '31.07.2017 modif compteur

            compteurtriangle += 1
            compteur.Text = CStr(compteurtriangle)

        End If

    End Sub

End Class
