' Handles the release of the draggable piece triangle22_4 on Panel1. A right-button release swaps
' it for triangle22_5. Any other release tries to snap it against a disabled triangle, which is
' how a placed piece shows here. Three placements are tried in turn: 30 to the right of a placed
' piece, 30 to its left, or 53 below it. Each side is checked through couleur_triangle and
' chiffrage, whose results come back in Module2 fields. A good placement with free, fitting sides
' opens a new calculseul window with one operand row per touching side; a taken spot or an
' unaccepted couleur sends the piece back to triangle22_1's position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Only e.button is read from the event arguments; the piece's position comes from its own
    ''' current Top and Left. Every neighbour is found by name among Panel1's controls, and all
    ''' results pass through Module2 fields, not return values or locals.
    ''' </summary>
    Private Sub triangle22_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_4.MouseUpEvent

        ' The handler returns after the swap, so the placement checks below do not run on
        ' triangle22_4.
        If (e.button = 2) Then  'clic droit

            ' Only visibility changes, so triangle22_5 appears wherever it already stands; its
            ' position is not copied from triangle22_4, and none of the Module2 placement flags
            ' are touched on this path.
            triangle22_4.Visible = False
            triangle22_5.Visible = True

            ' Bringing triangle22_5 to the front of the z-order draws it above any overlapping
            ' pieces in the same container.
            triangle22_5.BringToFront()
            Exit Sub

        End If

        'remise du triangle à 0 après le deplacement 
        If (e.button = 1) Then
            ' Only a left button release ends the drag state, but the placement checks below run for
            ' any button except the right one.
            _mouseDown = False

        End If

        ' These flags record what this release achieved: trg1, trg2 and trg3 mark a snap in the
        ' first, second or third phase, and the trd and trh flags mark the two other sides of that
        ' phase touching a placed piece. They are module fields, so clearing them here keeps a
        ' previous release from deciding which windows and rows are built below.
        Module2.trg1 = 0
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0

        ' Fixed digits of this piece, one per side. Each is paired in a calculation row with the
        ' digit read from the touching side of a neighbour: in the first phase chiffre1g goes with
        ' chiffre2d, chiffre1d with chiffre3g and chiffre1h with chiffre4b.
        Module2.chiffre1g = 2
        Module2.chiffre1d = 5
        Module2.chiffre1h = 6

        ' First phase scans the names triangle1_1 to triangle61_5 with odd suffixes only (a from 1
        ' to 61, b in 1, 3 and 5, so 183 names) and walks every Panel1 control for each. The
        ' dragged piece ends in _4, so it is never a candidate in these odd scans. The counters a
        ' and b are Module2 fields, not locals.
        For Module2.a = 1 To 61 Step 1
            For Module2.b = 1 To 5 Step 2

                ' Concatenating the two counters gives names such as "triangle7_3"; a name with no
                ' matching control in Panel1 simply finds nothing in the inner loop.
                Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                For Each Module2.ctrl In Panel1.Controls
                    If (Module2.ctrl.Name = Module2.triangle) Then

                        ' A candidate counts only when it is disabled and the piece is more than
                        ' one triangle height above socle1. Example: with socle1.Top 500 and
                        ' triangle1_1.Height 50, a Top of 449 passes and 450 does not, so a piece
                        ' dropped on the base never snaps here.
                        If Module2.ctrl.Enabled = False And triangle22_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle7_3" gives "7_3" and the key becomes "coul7_3d"; a length
                            ' running past the end just returns the rest. couleur_triangle runs
                            ' for every disabled candidate above the base, before the distance
                            ' test, and its outcome is read back from Module2.couleur.
                            Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"

                            Call couleur_triangle() 'recuperation de la couleur a la position du triangle

                            ' Snap test with a tolerance of 10 on each axis around the spot 30 to
                            ' the right of the candidate. Example: candidate at Left 100, Top 200
                            ' gives a target of Left 130; a piece at Left 137, Top 195 differs by
                            ' 7 and -5 and matches, while Left 141 (difference 11) does not.
                            If ((triangle22_4.Top - Module2.ctrl.Top <= 10) And (triangle22_4.Top - Module2.ctrl.Top >= -10) And (triangle22_4.Left - (Module2.ctrl.Left + 30) <= 10) And (triangle22_4.Left - (Module2.ctrl.Left + 30) >= -10)) Then

                                ' Across every scan, a "d" side accepts only couleur 3 or 4, a "g"
                                ' side only 2 or 4 and a "b" side only 1 or 4, so a value of 4
                                ' fits any side.
                                If (Module2.couleur = 3) Or (Module2.couleur = 4) Then

                                    ' The key handed to chiffrage is the same one used for the
                                    ' colour lookup. The digit it leaves in Module2.chiffred is
                                    ' copied into chiffre2d before any later chiffrage call can
                                    ' overwrite it.
                                    Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"

                                    Call chiffrage() 'comparer le chiffre

                                    Module2.chiffre2d = Module2.chiffred

                                    ' The exact snapped position matters because the side checks
                                    ' below compare with strict equality. The scan keeps going
                                    ' after a snap, so a later disabled candidate within 10 of the
                                    ' new position can move the piece again or send it back.
                                    triangle22_4.Top = Module2.ctrl.Top
                                    triangle22_4.Left = (Module2.ctrl.Left + 30)

                                    ' Disabling the piece marks it as placed in the same way as
                                    ' the candidates it was tested against, so later releases of
                                    ' other pieces can find it as a neighbour.
                                    triangle22_4.Enabled = False
                                    Module2.trg1 = 1

                                Else

                                    ' A position match with an unaccepted couleur returns the
                                    ' piece to triangle22_1's position and leaves the handler. The
                                    ' later phases, the occupancy check and the round counter are
                                    ' then all skipped.
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side of the first phase, checked only after a snap: a placed piece exactly 30 to
        ' the right at the same Top. Example: a piece snapped to Left 130, Top 200 touches only a
        ' candidate at Left 160, Top 200. This scan has no tolerance and no socle1 test.
        If (Module2.trg1 = 1) Then

            For Module2.c = 1 To 61 Step 1
                For Module2.d = 1 To 5 Step 2
                    Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                    For Each Module2.ctrl2 In Panel1.Controls

                        If (Module2.ctrl2.Name = Module2.triangle2) Then

                            ' couleur_triangle is again called for every disabled odd-suffixed
                            ' control, whether or not it touches the piece; only the touching one
                            ' is checked for couleur.
                            If Module2.ctrl2.Enabled = False Then

                                Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "g"

                                Call couleur_triangle() 'recupération de la couleur a la position du triangle

                                If ((triangle22_4.Left + 30 = Module2.ctrl2.Left) And (triangle22_4.Top = Module2.ctrl2.Top)) Then

                                    If (Module2.couleur = 2) Or (Module2.couleur = 4) Then

                                        Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"

                                        Call chiffrage() 'comparer le chiffre

                                        ' The neighbour's "g" digit is kept in chiffre3g and sets
                                        ' trd1, which fills the second row of the window below.
                                        Module2.chiffre3g = Module2.chiffreg

                                        Module2.trd1 = 1

                                    Else

                                        ' A touching piece with an unaccepted couleur undoes the
                                        ' snap. The piece goes back to triangle22_1's position and
                                        ' is enabled again, so it no longer counts as placed, and
                                        ' no window opens.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left

                                        triangle22_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third side of the first phase: a placed piece at the same Left whose Top is exactly 53
        ' less. Example: a piece at Left 130, Top 200 touches a candidate at Left 130, Top 147,
        ' whose "b" digit goes to chiffre4b and sets trh1.
        If (Module2.trg1 = 1) Then
            For Module2.f = 1 To 61 Step 1
                For Module2.g = 1 To 5 Step 2
                    Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g

                    For Each Module2.ctrl3 In Panel1.Controls

                        If (Module2.ctrl3.Name = Module2.triangle3) Then

                            If Module2.ctrl3.Enabled = False Then

                                Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "b"

                                Call couleur_triangle() 'recuperation de la couleur a la position du triangle

                                If (triangle22_4.Top - 53 = Module2.ctrl3.Top) And (triangle22_4.Left = Module2.ctrl3.Left) Then

                                    If (Module2.couleur = 1) Or (Module2.couleur = 4) Then


                                        Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "b"

                                        Call chiffrage() 'comparer le chiffre

                                        Module2.chiffre4b = Module2.chiffreb

                                        Module2.trh1 = 1

                                    Else

                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left

                                        triangle22_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Occupancy check over the even suffixes (_2, _4, _6). Any disabled piece at exactly the
        ' same Top and Left means the spot is taken, so the piece returns to triangle22_1's
        ' position and the handler ends before a window opens. The name test skips triangle22_4
        ' itself, which after a snap is disabled at that very position.
        For Module2.h = 1 To 61 Step 1
            For Module2.i = 2 To 6 Step 2

                Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                For Each Module2.ctrl4 In Panel1.Controls
                    If (Module2.ctrl4.Name = Module2.triangle4) Then

                        ' This check runs whether or not a snap happened in this phase, and it
                        ' looks only at the even-suffixed pieces; odd-suffixed ones are never
                        ' tested for sharing the exact position.
                        If Module2.ctrl4.Enabled = False Then

                            If (triangle22_4.Top = Module2.ctrl4.Top And triangle22_4.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle22_4") Then
                                triangle22_4.Enabled = True
                                triangle22_4.Top = triangle22_1.Top
                                triangle22_4.Left = triangle22_1.Left

                                triangle22_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A first-phase snap opens a new calculseul window each time; earlier windows are not
        ' closed here. The window is shown before its fields are filled. Module2.operation chooses
        ' the sign, 1 to 4 giving "+", "-", "x" and ":"; any other value leaves the first row
        ' unset.
        If (Module2.trg1 = 1) Then

            Dim calculeul1 As New calculseul
            calculeul1.Show()


            If (Module2.operation = 1) Then 'addition


                ' Addition keeps a fixed order: the neighbour's digit first, this piece's digit
                ' second.
                calculeul1.chiffre1.Text = Module2.chiffre2d
                calculeul1.chiffre2.Text = Module2.chiffre1g
                calculeul1.signe1.Text = "+"


            ElseIf (Module2.operation = 2) Then 'soustraction

                ' For subtraction the operand that compares greater goes first, so with 3 and 2
                ' the row reads 3 - 2 either way round. Equal values take the Else branch, which
                ' gives the same row.
                If (Module2.chiffre2d > Module2.chiffre1g) Then

                    calculeul1.chiffre1.Text = Module2.chiffre2d
                    calculeul1.chiffre2.Text = Module2.chiffre1g

                Else

                    calculeul1.chiffre1.Text = Module2.chiffre1g
                    calculeul1.chiffre2.Text = Module2.chiffre2d

                End If

                calculeul1.signe1.Text = "-"

            ElseIf (Module2.operation = 3) Then 'multiplication

                ' Randomize reseeds the generator and Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2. Rnd 0.3 gives Int(1.6) = 1 and keeps the neighbour's digit
                ' first; Rnd 0.7 gives Int(2.4) = 2 and swaps the order.
                Randomize()
                Module2.mul = Int((2 * Rnd()) + 1)

                If Module2.mul = 1 Then

                    calculeul1.chiffre1.Text = Module2.chiffre2d
                    calculeul1.chiffre2.Text = Module2.chiffre1g

                Else

                    calculeul1.chiffre1.Text = Module2.chiffre1g
                    calculeul1.chiffre2.Text = Module2.chiffre2d

                End If

                    calculeul1.signe1.Text = "x"

            ElseIf (Module2.operation = 4) Then 'division

                ' Division uses the same greater-first order as subtraction, so the dividend is
                ' the operand that compares greater.
                If (Module2.chiffre2d > Module2.chiffre1g) Then

                    calculeul1.chiffre1.Text = Module2.chiffre2d
                    calculeul1.chiffre2.Text = Module2.chiffre1g

                Else

                    calculeul1.chiffre1.Text = Module2.chiffre1g
                    calculeul1.chiffre2.Text = Module2.chiffre2d

                End If

                calculeul1.signe1.Text = ":"

            End If

            'multiplication x3
            If (Module2.trd1 = 1) Then

                ' Second row, filled only when the side 30 to the right touched a piece. chiffre3g
                ' is paired with this piece's chiffre1d, with the same ordering per operation as
                ' the first row.
                If (Module2.operation = 1) Then 'addition

                    calculeul1.chiffre3.Text = Module2.chiffre3g
                    calculeul1.chiffre4.Text = Module2.chiffre1d
                    calculeul1.signe2.Text = "+"

                ElseIf (Module2.operation = 2) Then 'soustraction

                    If (Module2.chiffre3g > Module2.chiffre1d) Then

                        calculeul1.chiffre3.Text = Module2.chiffre3g
                        calculeul1.chiffre4.Text = Module2.chiffre1d

                    Else

                        calculeul1.chiffre3.Text = Module2.chiffre1d
                        calculeul1.chiffre4.Text = Module2.chiffre3g

                    End If
                    calculeul1.signe2.Text = "-"


                ElseIf (Module2.operation = 3) Then 'multiplication


                    ' Each row draws its own random order, so the rows of one window can differ in
                    ' which operand comes first.
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)

                    If Module2.mul = 1 Then

                        calculeul1.chiffre3.Text = Module2.chiffre3g
                        calculeul1.chiffre4.Text = Module2.chiffre1d

                    Else

                        calculeul1.chiffre3.Text = Module2.chiffre1d
                        calculeul1.chiffre4.Text = Module2.chiffre3g

                    End If

                    calculeul1.signe2.Text = "x"


                ElseIf (Module2.operation = 4) Then 'division

                    If (Module2.chiffre3g > Module2.chiffre1d) Then

                        calculeul1.chiffre3.Text = Module2.chiffre3g
                        calculeul1.chiffre4.Text = Module2.chiffre1d

                    Else

                        calculeul1.chiffre3.Text = Module2.chiffre1d
                        calculeul1.chiffre4.Text = Module2.chiffre3g

                    End If

                    calculeul1.signe2.Text = ":"

                End If
            End If

            'multiplication x4
            If (Module2.trh1 = 1) Then

                ' Third row, for the piece touching 53 above: chiffre4b is paired with this
                ' piece's chiffre1h.
                If (Module2.operation = 1) Then 'addition

                    calculeul1.chiffre5.Text = Module2.chiffre4b
                    calculeul1.chiffre6.Text = Module2.chiffre1h
                    calculeul1.signe3.Text = "+"

                ElseIf (Module2.operation = 2) Then 'soustraction

                    If (Module2.chiffre4b > Module2.chiffre1h) Then

                        calculeul1.chiffre5.Text = Module2.chiffre4b
                        calculeul1.chiffre6.Text = Module2.chiffre1h

                    Else

                        calculeul1.chiffre5.Text = Module2.chiffre1h
                        calculeul1.chiffre6.Text = Module2.chiffre4b

                    End If

                    calculeul1.signe3.Text = "-"

                ElseIf (Module2.operation = 3) Then 'multiplication

                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)

                    If Module2.mul = 1 Then

                        calculeul1.chiffre5.Text = Module2.chiffre4b
                        calculeul1.chiffre6.Text = Module2.chiffre1h

                    Else

                        calculeul1.chiffre5.Text = Module2.chiffre1h
                        calculeul1.chiffre6.Text = Module2.chiffre4b

                    End If

                    calculeul1.signe3.Text = "x"

                ElseIf (Module2.operation = 4) Then 'division

                    If (Module2.chiffre4b > Module2.chiffre1h) Then

                        calculeul1.chiffre5.Text = Module2.chiffre4b
                        calculeul1.chiffre6.Text = Module2.chiffre1h
                    Else

                        calculeul1.chiffre5.Text = Module2.chiffre1h
                        calculeul1.chiffre6.Text = Module2.chiffre4b
                    End If

                    calculeul1.signe3.Text = ":"


                End If
            End If

            ' Rows whose side touched nothing show "/" and have their answer box disabled, so only
            ' rows with operands can be answered.
            If Module2.trd1 = 0 Then

                calculeul1.chiffre3.Text = "/"
                calculeul1.chiffre4.Text = "/"
                calculeul1.resultat2.Text = "/"
                calculeul1.resultat2.Enabled = False

            End If
            If Module2.trh1 = 0 Then

                calculeul1.chiffre5.Text = "/"
                calculeul1.chiffre6.Text = "/"
                calculeul1.resultat3.Text = "/"
                calculeul1.resultat3.Enabled = False

            End If
            ' The total box is disabled only when neither extra side touched, leaving the first
            ' row alone to answer.
            If (Module2.trd1 = 0) And (Module2.trh1 = 0) Then

                calculeul1.total.Text = "/"
                calculeul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its pair of m labels. The first row's labels are always set; rows left as "/" get no
            ' prefix.
            If Module2.chiffremultiple = 1 Then
                'affichage multiplication 
                'resultat 1 
                calculeul1.m1.Text = Module2.nombrechiffre & " x"
                calculeul1.m2.Text = Module2.nombrechiffre & " x"

                'multiplication x3
                If Module2.trd1 = 1 Then
                    calculeul1.m3.Text = Module2.nombrechiffre & " x"
                    calculeul1.m4.Text = Module2.nombrechiffre & " x"
                End If

                'multiplication x4
                If Module2.trh1 = 1 Then
                    calculeul1.m5.Text = Module2.nombrechiffre & " x"
                    calculeul1.m6.Text = Module2.nombrechiffre & " x"
                End If
            End If

        End If


        ' Second phase, tried only when the first found no match. It mirrors the first: the piece
        ' snaps 30 to the left of a placed piece and uses that piece's "g" side. The whole second
        ' and third phases sit inside this block.
        If (Module2.trg1 = 0) Then

            For Module2.a = 1 To 61 Step 1
                For Module2.b = 1 To 5 Step 2

                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                    For Each Module2.ctrl In Panel1.Controls
                        If (Module2.ctrl.Name = Module2.triangle) Then

                            ' The same two conditions as in the first phase: the candidate is
                            ' disabled and the piece is more than one triangle height above
                            ' socle1.
                            If Module2.ctrl.Enabled = False And triangle22_4.Top < socle1.Top - triangle1_1.Height Then

                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"

                                Call couleur_triangle() 'recuperation de la couleur a la position du triangle

                                ' Example: a candidate at Left 100, Top 200 gives a target of Left
                                ' 70; a piece at Left 62, Top 204 differs by -8 and 4, so it
                                ' matches and is set to exactly Left 70, Top 200.
                                If ((triangle22_4.Top - Module2.ctrl.Top <= 10) And (triangle22_4.Top - Module2.ctrl.Top >= -10) And (triangle22_4.Left - (Module2.ctrl.Left - 30) <= 10) And (triangle22_4.Left - (Module2.ctrl.Left - 30) >= -10)) Then

                                    If (Module2.couleur = 2) Or (Module2.couleur = 4) Then

                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"

                                        Call chiffrage() 'comparer le chiffre

                                        ' chiffre2g holds the neighbour's "g" digit for the first
                                        ' row of the second window, paired there with chiffre1d.
                                        Module2.chiffre2g = Module2.chiffreg

                                        triangle22_4.Top = Module2.ctrl.Top
                                        triangle22_4.Left = (Module2.ctrl.Left - 30)

                                        triangle22_4.Enabled = False
                                        Module2.trg2 = 1
                                        Module2.gauche = 1

                                    Else

                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The other side now lies 30 further left. With the piece at Left 70, Top 200, a
            ' placed piece at exactly Left 40, Top 200 touches and supplies its "d" digit as
            ' chiffre3d.
            If (Module2.trg2 = 1) Then

                For Module2.c = 1 To 61 Step 1
                    For Module2.d = 1 To 5 Step 2
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                        For Each Module2.ctrl2 In Panel1.Controls

                            If (Module2.ctrl2.Name = Module2.triangle2) Then

                                If Module2.ctrl2.Enabled = False Then

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"

                                    Call couleur_triangle() 'recupération de la couleur a la position du triangle

                                    If ((triangle22_4.Left - 30 = Module2.ctrl2.Left) And (triangle22_4.Top = Module2.ctrl2.Top)) Then

                                        If (Module2.couleur = 3) Or (Module2.couleur = 4) Then


                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"

                                            Call chiffrage() 'comparer le chiffre

                                            Module2.chiffre3d = Module2.chiffred

                                            Module2.trd2 = 1

                                        Else

                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left

                                            triangle22_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The side 53 above is checked exactly as in the first phase, writing chiffre4b and
            ' trh2.
            If (Module2.trg2 = 1) Then
                For Module2.f = 1 To 61 Step 1
                    For Module2.g = 1 To 5 Step 2
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g

                        For Each Module2.ctrl3 In Panel1.Controls

                            If (Module2.ctrl3.Name = Module2.triangle3) Then

                                If Module2.ctrl3.Enabled = False Then

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "b"

                                    Call couleur_triangle() 'recuperation de la couleur a la position du triangle

                                    If (triangle22_4.Top - 53 = Module2.ctrl3.Top) And (triangle22_4.Left = Module2.ctrl3.Left) Then

                                        If (Module2.couleur = 1) Or (Module2.couleur = 4) Then


                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "b"

                                            Call chiffrage() 'comparer le chiffre

                                            Module2.chiffre4b = Module2.chiffreb

                                            Module2.trh2 = 1

                                        Else

                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left

                                            triangle22_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check as in the first phase, repeated for the second-phase position;
            ' it also runs when nothing snapped.
            For Module2.h = 1 To 61 Step 1
                For Module2.i = 2 To 6 Step 2

                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                    For Each Module2.ctrl4 In Panel1.Controls
                        If (Module2.ctrl4.Name = Module2.triangle4) Then

                            If Module2.ctrl4.Enabled = False Then

                                If (triangle22_4.Top = Module2.ctrl4.Top And triangle22_4.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle22_4") Then
                                    triangle22_4.Enabled = True
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left

                                    triangle22_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The second window pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g and
            ' chiffre4b with chiffre1h. The ordering rules per operation are the same as in the
            ' first window.
            If (Module2.trg2 = 1) Then

                Dim calculeul2 As New calculseul
                calculeul2.Show()

                If (Module2.operation = 1) Then 'addition

                    calculeul2.chiffre1.Text = Module2.chiffre2g
                    calculeul2.chiffre2.Text = Module2.chiffre1d
                    calculeul2.signe1.Text = "+"

                ElseIf (Module2.operation = 2) Then 'soustraction


                    ' With chiffre2g 4 and chiffre1d 5 the Else branch runs and the row reads 5 -
                    ' 4.
                    If (Module2.chiffre2g > Module2.chiffre1d) Then

                        calculeul2.chiffre1.Text = Module2.chiffre2g
                        calculeul2.chiffre2.Text = Module2.chiffre1d

                    Else

                        calculeul2.chiffre1.Text = Module2.chiffre1d
                        calculeul2.chiffre2.Text = Module2.chiffre2g

                    End If

                    calculeul2.signe1.Text = "-"

                ElseIf (Module2.operation = 3) Then 'multiplication


                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)

                    If Module2.mul = 1 Then

                        calculeul2.chiffre1.Text = Module2.chiffre2g
                        calculeul2.chiffre2.Text = Module2.chiffre1d

                    Else

                        calculeul2.chiffre1.Text = Module2.chiffre1d
                        calculeul2.chiffre2.Text = Module2.chiffre2g

                    End If

                    calculeul2.signe1.Text = "x"

                ElseIf (Module2.operation = 4) Then 'division


                    If (Module2.chiffre2g > Module2.chiffre1d) Then

                        calculeul2.chiffre1.Text = Module2.chiffre2g
                        calculeul2.chiffre2.Text = Module2.chiffre1d

                    Else

                        calculeul2.chiffre1.Text = Module2.chiffre1d
                        calculeul2.chiffre2.Text = Module2.chiffre2g

                    End If

                    calculeul2.signe1.Text = ":"

                End If


                'multiplication x3
                If (Module2.trd2 = 1) Then


                    If (Module2.operation = 1) Then 'addition

                        calculeul2.chiffre3.Text = Module2.chiffre3d
                        calculeul2.chiffre4.Text = Module2.chiffre1g
                        calculeul2.signe2.Text = "+"


                    ElseIf (Module2.operation = 2) Then 'soustraction

                        If (Module2.chiffre3d > Module2.chiffre1g) Then

                            calculeul2.chiffre3.Text = Module2.chiffre3d
                            calculeul2.chiffre4.Text = Module2.chiffre1g

                        Else

                            calculeul2.chiffre3.Text = Module2.chiffre1g
                            calculeul2.chiffre4.Text = Module2.chiffre3d

                        End If

                        calculeul2.signe2.Text = "-"

                    ElseIf (Module2.operation = 3) Then 'multiplication


                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)

                        If Module2.mul = 1 Then

                            calculeul2.chiffre3.Text = Module2.chiffre3d
                            calculeul2.chiffre4.Text = Module2.chiffre1g

                        Else

                            calculeul2.chiffre3.Text = Module2.chiffre1g
                            calculeul2.chiffre4.Text = Module2.chiffre3d

                        End If

                        calculeul2.signe2.Text = "x"

                    ElseIf (Module2.operation = 4) Then 'division

                        If (Module2.chiffre3d > Module2.chiffre1g) Then

                            calculeul2.chiffre3.Text = Module2.chiffre3d
                            calculeul2.chiffre4.Text = Module2.chiffre1g

                        Else

                            calculeul2.chiffre3.Text = Module2.chiffre1g
                            calculeul2.chiffre4.Text = Module2.chiffre3d

                        End If

                        calculeul2.signe2.Text = ":"

                    End If
                End If

                'multiplication x4
                If (Module2.trh2 = 1) Then


                    If (Module2.operation = 1) Then 'addition

                        calculeul2.chiffre5.Text = Module2.chiffre4b
                        calculeul2.chiffre6.Text = Module2.chiffre1h
                        calculeul2.signe3.Text = "+"

                    ElseIf (Module2.operation = 2) Then 'soustraction


                        If (Module2.chiffre4b > Module2.chiffre1h) Then

                            calculeul2.chiffre5.Text = Module2.chiffre4b
                            calculeul2.chiffre6.Text = Module2.chiffre1h

                        Else

                            calculeul2.chiffre5.Text = Module2.chiffre1h
                            calculeul2.chiffre6.Text = Module2.chiffre4b

                        End If

                        calculeul2.signe3.Text = "-"

                    ElseIf (Module2.operation = 3) Then 'multiplication

                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)

                        If Module2.mul = 1 Then

                            calculeul2.chiffre5.Text = Module2.chiffre4b
                            calculeul2.chiffre6.Text = Module2.chiffre1h

                        Else

                            calculeul2.chiffre5.Text = Module2.chiffre1h
                            calculeul2.chiffre6.Text = Module2.chiffre4b

                        End If
                        calculeul2.signe3.Text = "x"

                    ElseIf (Module2.operation = 4) Then 'division

                        If (Module2.chiffre4b > Module2.chiffre1h) Then

                            calculeul2.chiffre5.Text = Module2.chiffre4b
                            calculeul2.chiffre6.Text = Module2.chiffre1h

                        Else

                            calculeul2.chiffre5.Text = Module2.chiffre1h
                            calculeul2.chiffre6.Text = Module2.chiffre4b

                        End If

                        calculeul2.signe3.Text = ":"

                    End If
                End If

                ' As in the first window, trd2 and trh2 decide which extra rows are blanked with
                ' "/" and whether the total box stays usable.
                If Module2.trd2 = 0 Then

                    calculeul2.chiffre3.Text = "/"
                    calculeul2.chiffre4.Text = "/"
                    calculeul2.resultat2.Text = "/"
                    calculeul2.resultat2.Enabled = False

                End If
                If Module2.trh2 = 0 Then

                    calculeul2.chiffre5.Text = "/"
                    calculeul2.chiffre6.Text = "/"
                    calculeul2.resultat3.Text = "/"
                    calculeul2.resultat3.Enabled = False

                End If
                If (Module2.trd2 = 0) And (Module2.trh2 = 0) Then

                    calculeul2.total.Text = "/"
                    calculeul2.total.Enabled = False

                End If

                If Module2.chiffremultiple = 1 Then
                    'affichage multiplication 
                    'resultat 1 
                    calculeul2.m1.Text = Module2.nombrechiffre & " x"
                    calculeul2.m2.Text = Module2.nombrechiffre & " x"

                    'multiplication x3
                    If Module2.trd2 = 1 Then
                        calculeul2.m3.Text = Module2.nombrechiffre & " x"
                        calculeul2.m4.Text = Module2.nombrechiffre & " x"
                    End If

                    'multiplication x4
                    If Module2.trh2 = 1 Then
                        calculeul2.m5.Text = Module2.nombrechiffre & " x"
                        calculeul2.m6.Text = Module2.nombrechiffre & " x"
                    End If
                End If
            End If

            ' Third phase, reached only when neither side snap matched. The piece snaps 53 below a
            ' placed piece at the same Left and uses that piece's "b" side.
            If (Module2.trg1 = 0 And Module2.trg2 = 0) Then

                'verification si le triangle de droite est placer sur un autre triangle
                For Module2.a = 1 To 61 Step 1
                    For Module2.b = 1 To 5 Step 2

                        Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                        For Each Module2.ctrl In Panel1.Controls
                            If (Module2.ctrl.Name = Module2.triangle) Then

                                If Module2.ctrl.Enabled = False And triangle22_4.Top < socle1.Top - triangle1_1.Height Then

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "b"

                                    Call couleur_triangle() 'recuperation de la couleur a la position du triangle

                                    ' The offset 53 is subtracted before the tolerance test.
                                    ' Example: a candidate at Left 100, Top 200 and a piece at
                                    ' Left 104, Top 260 give 260 - 200 - 53 = 7 and 4, both within
                                    ' 10, so the piece is set to Left 100, Top 253.
                                    If ((triangle22_4.Top - Module2.ctrl.Top - 53 <= 10) And (triangle22_4.Top - Module2.ctrl.Top - 53 >= -10) And (triangle22_4.Left - Module2.ctrl.Left <= 10) And (triangle22_4.Left - Module2.ctrl.Left >= -10)) Then
                                        If (Module2.couleur = 1) Or (Module2.couleur = 4) Then

                                            Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "b"

                                            Call chiffrage() 'comparer le chiffre

                                            ' chiffre2b holds the digit of the piece above and is
                                            ' paired with chiffre1h in the first row of the third
                                            ' window.
                                            Module2.chiffre2b = Module2.chiffreb

                                            triangle22_4.Top = Module2.ctrl.Top + 53
                                            triangle22_4.Left = Module2.ctrl.Left

                                            triangle22_4.Enabled = False
                                            Module2.trg3 = 1

                                        Else

                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next


                ' From the position below, the "d" side is sought exactly 30 to the left and the
                ' "g" side exactly 30 to the right, both at the same Top. With the piece at Left
                ' 100, Top 253, these are Left 70 and Left 130.
                If (Module2.trg3 = 1) Then

                    For Module2.c = 1 To 61 Step 1
                        For Module2.d = 1 To 5 Step 2
                            Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                            For Each Module2.ctrl2 In Panel1.Controls

                                If (Module2.ctrl2.Name = Module2.triangle2) Then

                                    If Module2.ctrl2.Enabled = False Then

                                        Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"

                                        Call couleur_triangle() 'recupération de la couleur a la position du triangle

                                        If ((triangle22_4.Left - 30 = Module2.ctrl2.Left) And (triangle22_4.Top = Module2.ctrl2.Top)) Then

                                            If (Module2.couleur = 3) Or (Module2.couleur = 4) Then


                                                Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"

                                                Call chiffrage() 'comparer le chiffre

                                                Module2.chiffre3d = Module2.chiffred
                                                Module2.trd3 = 1

                                            Else

                                                triangle22_4.Top = triangle22_1.Top
                                                triangle22_4.Left = triangle22_1.Left

                                                triangle22_4.Enabled = True

                                                Exit Sub

                                            End If
                                        End If


                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                If (Module2.trg3 = 1) Then
                    For Module2.f = 1 To 61 Step 1
                        For Module2.g = 1 To 5 Step 2
                            Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g

                            For Each Module2.ctrl3 In Panel1.Controls

                                If (Module2.ctrl3.Name = Module2.triangle3) Then

                                    If Module2.ctrl3.Enabled = False Then

                                        Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "g"

                                        Call couleur_triangle() 'recuperation de la couleur a la position du triangle

                                        If (triangle22_4.Left + 30 = Module2.ctrl3.Left) And (triangle22_4.Top = Module2.ctrl3.Top) Then

                                            If (Module2.couleur = 2) Or (Module2.couleur = 4) Then


                                                Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "g"

                                                Call chiffrage() 'comparer le chiffre

                                                ' The "g" neighbour's digit lands in chiffre4g here,
                                                ' unlike the first phase, where the third side's
                                                ' digit went to chiffre4b.
                                                Module2.chiffre4g = Module2.chiffreg

                                                Module2.trh3 = 1

                                            Else

                                                triangle22_4.Top = triangle22_1.Top
                                                triangle22_4.Left = triangle22_1.Left

                                                triangle22_4.Enabled = True

                                                Exit Sub

                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' Occupancy check for the third-phase position; a taken spot again sends the piece
                ' back before the window opens.
                For Module2.h = 1 To 61 Step 1
                    For Module2.i = 2 To 6 Step 2

                        Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                        For Each Module2.ctrl4 In Panel1.Controls
                            If (Module2.ctrl4.Name = Module2.triangle4) Then

                                If Module2.ctrl4.Enabled = False Then

                                    If (triangle22_4.Top = Module2.ctrl4.Top And triangle22_4.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle22_4") Then
                                        triangle22_4.Enabled = True
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left

                                        triangle22_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                ' Third window: chiffre2b with chiffre1h in the first row, chiffre3d with
                ' chiffre1g in the second and chiffre4g with chiffre1d in the third. The second
                ' and third rows depend on trd3 and trh3 as in the other windows.
                If (Module2.trg3 = 1) Then

                    Dim calculeul3 As New calculseul
                    calculeul3.Show()

                    If (Module2.operation = 1) Then 'addition

                        calculeul3.chiffre1.Text = Module2.chiffre2b
                        calculeul3.chiffre2.Text = Module2.chiffre1h
                        calculeul3.signe1.Text = "+"

                    ElseIf (Module2.operation = 2) Then 'soustraction


                        If (Module2.chiffre2b > Module2.chiffre1h) Then

                            calculeul3.chiffre1.Text = Module2.chiffre2b
                            calculeul3.chiffre2.Text = Module2.chiffre1h

                        Else

                            calculeul3.chiffre1.Text = Module2.chiffre1h
                            calculeul3.chiffre2.Text = Module2.chiffre2b

                        End If

                        calculeul3.signe1.Text = "-"

                    ElseIf (Module2.operation = 3) Then 'multiplication


                        ' Same one-or-two draw as before: Rnd 0.49 gives Int(1.98) = 1 and keeps
                        ' chiffre2b first.
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)

                        If Module2.mul = 1 Then

                            calculeul3.chiffre1.Text = Module2.chiffre2b
                            calculeul3.chiffre2.Text = Module2.chiffre1h

                        Else

                            calculeul3.chiffre1.Text = Module2.chiffre1h
                            calculeul3.chiffre2.Text = Module2.chiffre2b

                        End If
                        calculeul3.signe1.Text = "x"

                    ElseIf (Module2.operation = 4) Then 'division
                        If (Module2.chiffre2b > Module2.chiffre1h) Then

                            calculeul3.chiffre1.Text = Module2.chiffre2b
                            calculeul3.chiffre2.Text = Module2.chiffre1h

                        Else

                            calculeul3.chiffre1.Text = Module2.chiffre1h
                            calculeul3.chiffre2.Text = Module2.chiffre2b

                        End If

                        calculeul3.signe1.Text = ":"

                    End If

                    'multiplication x3
                    If (Module2.trd3 = 1) Then


                        If (Module2.operation = 1) Then 'addition

                            calculeul3.chiffre3.Text = Module2.chiffre3d
                            calculeul3.chiffre4.Text = Module2.chiffre1g
                            calculeul3.signe2.Text = "+"

                        ElseIf (Module2.operation = 2) Then 'soustraction


                            If (Module2.chiffre3d > Module2.chiffre1g) Then

                                calculeul3.chiffre3.Text = Module2.chiffre3d
                                calculeul3.chiffre4.Text = Module2.chiffre1g


                            Else

                                calculeul3.chiffre3.Text = Module2.chiffre1g
                                calculeul3.chiffre4.Text = Module2.chiffre3d

                            End If

                            calculeul3.signe2.Text = "-"

                        ElseIf (Module2.operation = 3) Then 'multiplication


                            Randomize()
                            Module2.mul = Int((2 * Rnd()) + 1)

                            If Module2.mul = 1 Then

                                calculeul3.chiffre3.Text = Module2.chiffre3d
                                calculeul3.chiffre4.Text = Module2.chiffre1g

                            Else

                                calculeul3.chiffre3.Text = Module2.chiffre1g
                                calculeul3.chiffre4.Text = Module2.chiffre3d

                            End If
                            calculeul3.signe2.Text = "x"

                        ElseIf (Module2.operation = 4) Then 'division

                            If (Module2.chiffre3d > Module2.chiffre1g) Then

                                calculeul3.chiffre3.Text = Module2.chiffre3d
                                calculeul3.chiffre4.Text = Module2.chiffre1g


                            Else

                                calculeul3.chiffre3.Text = Module2.chiffre1g
                                calculeul3.chiffre4.Text = Module2.chiffre3d

                            End If

                            calculeul3.signe2.Text = ":"


                        End If
                    End If

                    'multiplication x4
                    If (Module2.trh3 = 1) Then

                        If (Module2.operation = 1) Then 'addition

                            calculeul3.chiffre5.Text = Module2.chiffre4g
                            calculeul3.chiffre6.Text = Module2.chiffre1d
                            calculeul3.signe3.Text = "+"

                        ElseIf (Module2.operation = 2) Then 'soustraction


                            If (Module2.chiffre4g > Module2.chiffre1d) Then

                                calculeul3.chiffre5.Text = Module2.chiffre4g
                                calculeul3.chiffre6.Text = Module2.chiffre1d

                            Else

                                calculeul3.chiffre5.Text = Module2.chiffre1d
                                calculeul3.chiffre6.Text = Module2.chiffre4g

                            End If

                            calculeul3.signe3.Text = "-"

                        ElseIf (Module2.operation = 3) Then 'multiplication

                            Randomize()
                            Module2.mul = Int((2 * Rnd()) + 1)

                            If Module2.mul = 1 Then

                                calculeul3.chiffre5.Text = Module2.chiffre4g
                                calculeul3.chiffre6.Text = Module2.chiffre1d

                            Else

                                calculeul3.chiffre5.Text = Module2.chiffre1d
                                calculeul3.chiffre6.Text = Module2.chiffre4g

                            End If
                            calculeul3.signe3.Text = "x"

                        ElseIf (Module2.operation = 4) Then 'division

                            If (Module2.chiffre4g > Module2.chiffre1d) Then

                                calculeul3.chiffre5.Text = Module2.chiffre4g
                                calculeul3.chiffre6.Text = Module2.chiffre1d


                            Else

                                calculeul3.chiffre5.Text = Module2.chiffre1d
                                calculeul3.chiffre6.Text = Module2.chiffre4g

                            End If

                            calculeul3.signe3.Text = ":"


                        End If
                    End If


                    'multiplication x3
                    If Module2.trd3 = 0 Then

                        calculeul3.chiffre3.Text = "/"
                        calculeul3.chiffre4.Text = "/"
                        calculeul3.resultat2.Text = "/"
                        calculeul3.resultat2.Enabled = False

                    End If

                    'multiplication x4
                    If Module2.trh3 = 0 Then

                        calculeul3.chiffre5.Text = "/"
                        calculeul3.chiffre6.Text = "/"
                        calculeul3.resultat3.Text = "/"
                        calculeul3.resultat3.Enabled = False

                    End If
                    If (Module2.trd3 = 0) And (Module2.trh3 = 0) Then

                        calculeul3.total.Text = "/"
                        calculeul3.total.Enabled = False

                    End If

                    ' The m labels follow the same rule as in the other windows: the first row
                    ' always gets the prefix, the others only if their side touched.
                    If Module2.chiffremultiple = 1 Then
                        'affichage multiplication 
                        'resultat 1 
                        calculeul3.m1.Text = Module2.nombrechiffre & " x"
                        calculeul3.m2.Text = Module2.nombrechiffre & " x"

                        'multiplication x3
                        If Module2.trd3 = 1 Then
                            calculeul3.m3.Text = Module2.nombrechiffre & " x"
                            calculeul3.m4.Text = Module2.nombrechiffre & " x"
                        End If

                        'multiplication x4
                        If Module2.trh3 = 1 Then
                            calculeul3.m5.Text = Module2.nombrechiffre & " x"
                            calculeul3.m6.Text = Module2.nombrechiffre & " x"
                        End If
                    End If
                End If
            End If

        End If


        ' When no phase placed the piece, it returns to triangle22_1's position. This covers a
        ' release at or below the socle1 limit and a release out of range of every placed piece.
        If (Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0) Then 'si module2.trg1=0 et qu'il ny a aucun triangle de gauche

            'tiangle de droite reviens a sa place d'origine 
            triangle22_4.Top = triangle22_1.Top
            triangle22_4.Left = triangle22_1.Left

        End If


        'compteur des tour de calcule

        If (Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1) Then
            ' The counter grows only when a window was opened and the handler reached its end.
            ' Every early Exit Sub above skips it, so a release that is sent back never counts.
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            compteur.Text = Module2.compteurtriangle

        End If

    End Sub

End Class
