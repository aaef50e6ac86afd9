' Handles the release of the draggable piece triangle8_4 on Panel1: a button-2 release swaps it
' for triangle8_5, and any other release tries to snap it against a piece already fixed on the
' board. Three placements are tried in order: 30 pixels right of a placed piece, then 30 pixels
' left of one, then 53 pixels below one. Each is tried only while no earlier one has succeeded.
' Edge colours come from couleur_triangle and edge numbers from chiffrage, both steered through
' shared fields such as couleur1, couleur, chiffre and chiffreg/chiffred/chiffreb. After a snap
' the code looks for more touching neighbours and refuses the drop if an even-suffixed placed
' piece already sits on that exact spot. It then opens a calculseul window with one to three
' operand pairs, using the operator chosen by the shared operation field. A refused drop puts the
' piece back where triangle8_1 sits, and an accepted one increments compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release over triangle8_4 and returns nothing. Every outcome shows up in
    ''' the piece's Top, Left and Enabled, in the shared tr* flags and chiffre* fields, and possibly
    ''' in a newly shown calculseul window.
    ''' </summary>
    Private Sub triangle8_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_4.MouseUpEvent
        ' Button 2 is the right button in this ActiveX mouse event. It hides this piece and brings
        ' triangle8_5 to the front in its place, then leaves before any snapping, so a right-click
        ' never places or scores the piece.
        If e.button = 2 Then
            triangle8_4.Visible = False
            triangle8_5.Visible = True
            triangle8_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the shared _mouseDown flag. Any other button that is not 2 still
        ' goes through all the placement logic below with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, for each attempt (1 right, 2 left, 3 below), whether the snap
        ' (trg) and the two extra neighbours (trd, trh) were found. They are not local, so they
        ' must be zeroed here or the previous release's values would gate the blocks below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The numbers on this piece's own g, d and h edges. Each is paired with a neighbour's edge
        ' number when a calculation window is filled; for example, after a right-side snap,
        ' chiffre1g is paired with the matched piece's d number.
        chiffre1g = 2
        chiffre1d = 1
        chiffre1h = 7

        'position de droite'
        For a = 1 To 61
            ' Only names with an odd suffix (1, 3, 5) can be snapped against. With a running from
            ' 1 to 61 this builds up to 183 names, and each name triggers a full pass over
            ' Panel1.Controls.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Loop through all the controls in Panel1.  
                For Each ctrl In Panel1.Controls
                    ' Matching by name is what ties the built string to a real control; a name
                    ' with no control on the panel simply matches nothing.
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how this code marks a piece as fixed on the board, as
                        ' it does for triangle8_4 on a snap. The release must also lie above the
                        ' socle: with socle1.Top = 500 and triangle1_1.Height = 53, Top must be
                        ' under 447.
                        If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 keeps everything after the eight letters of
                            ' "triangle", so "triangle12_3" gives "coul12_3d". couleur_triangle
                            ' takes no arguments, so couleur1 must be set before the call, and its
                            ' outcome is then tested through couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap zone allows up to 10 pixels, inclusive, on each axis around
                            ' the spot 30 pixels right of the placed piece. Example: a piece at
                            ' Top 100, Left 200 and a release at Top 106, Left 224 give
                            ' differences 6 and -6, so the piece snaps to Top 100, Left 230.
                            If triangle8_4.Top - (ctrl.Top) <= 10 And triangle8_4.Top - (ctrl.Top) >= -10 And triangle8_4.Left - (ctrl.Left + 30) <= 10 And triangle8_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 3 and 4 accept a right-side join. Any other colour
                                ' inside the snap zone refuses the whole drop at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is steered the same way through chiffre. The
                                    ' d-edge number is then read from chiffred into chiffre2d,
                                    ' which is the first operand of row one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Copying the placed piece's Top exactly is what lets the
                                    ' later neighbour checks use strict equality instead of a
                                    ' tolerance.
                                    triangle8_4.Top = ctrl.Top
                                    triangle8_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle8_4 as placed. From then on it
                                    ' matches the Enabled = False tests of other scans, which is
                                    ' why the overlap check below has to exclude it by name.
                                    triangle8_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused colour sends the piece back to triangle8_1's
                                    ' coordinates and skips every later step, so no window opens
                                    ' and the counter does not change.
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'position du haut et partie droite du socle'


        If trg1 = 1 Then 'position de droite'

            ' With the piece now snapped, look for a second placed piece exactly 30 pixels further
            ' right on the same Top. No tolerance is needed because the snap copied exact
            ' coordinates.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' Loop through all the controls in Panel1.  
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For a piece lying to the right of triangle8_4, its g edge colour
                                ' is the one looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_4.Left + 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                    ' Colour 2 or 4 accepts. chiffreg is stored in chiffre3g,
                                    ' which is paired with chiffre1d in the window's second row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the earlier snap: the position returns
                                        ' to triangle8_1 and Enabled goes back to True, so the
                                        ' piece no longer counts as placed.
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check for the right-side snap: a placed piece exactly 53 pixels above in the same
        ' column, joined through its b edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    ' Loop through all the controls in Panel1.  
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: triangle8_4 at Top 153, Left 230 matches a placed piece
                                ' at Top 100, Left 230.
                                If triangle8_4.Top - 53 = ctrl3.Top And triangle8_4.Left = ctrl3.Left Then
                                    ' Colour 1 or 4 accepts. The b number becomes chiffre4b for
                                    ' row three; any other colour undoes the snap, as in the check
                                    ' above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' si le triangle8_4 n'est pas en face d'un triangle de couleur = a0, alors triangle8_4 retourne en place ainsi que son socle.
        For h = 1 To 61
            ' Overlap guard: even suffixes (2, 4, 6) are scanned for a placed piece at exactly the
            ' same Top and Left. triangle8_4 itself has an even suffix and is now disabled, so the
            ' name test keeps it from colliding with itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                ' Loop through all the controls in Panel1.  
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                ' A collision cancels the drop. The tr flags keep their values,
                                ' but the early exit stops the window and the counter from acting
                                ' on them.
                                triangle8_4.Enabled = True
                                triangle8_4.Top = triangle8_1.Top
                                triangle8_4.Left = triangle8_1.Left
                                triangle8_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a right-side snap that passed every check reaches this point. Each such release
        ' creates and shows a new calculseul window.
        If trg1 = 1 Then
            Dim FenCal As New calculseul
            FenCal.Show()
            ' operation picks the operator for all rows: 1 is "+", 2 is "-", 3 is "x" and 4 is
            ' ":". Any other value leaves signe1 and the first operands untouched.
            If operation = 1 Then
                FenCal.chiffre1.Text = chiffre2d
                FenCal.chiffre2.Text = chiffre1g
                FenCal.signe1.Text = "+"

            Else
                If operation = 2 Then
                    ' For "-" the larger number goes first, which keeps the difference from going
                    ' below zero; for example, chiffre2d 3 and chiffre1g 2 give 3 - 2.
                    If chiffre2d > chiffre1g Then
                        FenCal.chiffre1.Text = chiffre2d
                        FenCal.chiffre2.Text = chiffre1g
                    Else
                        FenCal.chiffre1.Text = chiffre1g
                        FenCal.chiffre2.Text = chiffre2d
                    End If
                    FenCal.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields 1
                        ' or 2 because Rnd lies in [0, 1): 0.3 gives 1.6, which becomes 1, and 0.7
                        ' gives 2.4, which becomes 2. The result only swaps the operand order for
                        ' multiplication.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            FenCal.chiffre1.Text = chiffre2d
                            FenCal.chiffre2.Text = chiffre1g
                        Else
                            FenCal.chiffre1.Text = chiffre1g
                            FenCal.chiffre2.Text = chiffre2d
                        End If
                        FenCal.signe1.Text = "x"
                    Else
                        ' Division uses the same larger-first order as subtraction, e.g. 2 and 8
                        ' are shown as 8 : 2.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                FenCal.chiffre1.Text = chiffre2d
                                FenCal.chiffre2.Text = chiffre1g
                            Else
                                FenCal.chiffre1.Text = chiffre1g
                                FenCal.chiffre2.Text = chiffre2d
                            End If
                            FenCal.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row two is filled only when the right-hand neighbour was found, pairing its g number
            ' with this piece's d number under the same operator rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    FenCal.chiffre3.Text = chiffre3g
                    FenCal.chiffre4.Text = chiffre1d
                    FenCal.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            FenCal.chiffre3.Text = chiffre3g
                            FenCal.chiffre4.Text = chiffre1d
                        Else
                            FenCal.chiffre3.Text = chiffre1d
                            FenCal.chiffre4.Text = chiffre3g
                        End If
                        FenCal.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                FenCal.chiffre3.Text = chiffre3g
                                FenCal.chiffre4.Text = chiffre1d
                            Else
                                FenCal.chiffre3.Text = chiffre1d
                                FenCal.chiffre4.Text = chiffre3g
                            End If
                            FenCal.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    FenCal.chiffre3.Text = chiffre3g
                                    FenCal.chiffre4.Text = chiffre1d
                                Else
                                    FenCal.chiffre3.Text = chiffre1d
                                    FenCal.chiffre4.Text = chiffre3g
                                End If
                                FenCal.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Row three is for the piece above: its b number against this piece's h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    FenCal.chiffre5.Text = chiffre4b
                    FenCal.chiffre6.Text = chiffre1h
                    FenCal.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            FenCal.chiffre5.Text = chiffre4b
                            FenCal.chiffre6.Text = chiffre1h
                        Else
                            FenCal.chiffre5.Text = chiffre1h
                            FenCal.chiffre6.Text = chiffre4b
                        End If
                        FenCal.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                FenCal.chiffre5.Text = chiffre4b
                                FenCal.chiffre6.Text = chiffre1h
                            Else
                                FenCal.chiffre5.Text = chiffre1h
                                FenCal.chiffre6.Text = chiffre4b
                            End If
                            FenCal.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    FenCal.chiffre5.Text = chiffre4b
                                    FenCal.chiffre6.Text = chiffre1h
                                Else
                                    FenCal.chiffre5.Text = chiffre1h
                                    FenCal.chiffre6.Text = chiffre4b
                                End If
                                FenCal.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in its result, and the
            ' result field is disabled so it cannot be filled in.
            If trd1 = 0 Then
                FenCal.chiffre3.Text = "/"
                FenCal.chiffre4.Text = "/"
                FenCal.resultat2.Text = "/"
                FenCal.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                FenCal.chiffre5.Text = "/"
                FenCal.chiffre6.Text = "/"
                FenCal.resultat3.Text = "/"
                FenCal.resultat3.Enabled = False
            End If

            ' When neither extra row exists, only row one remains, so the total field shows "/"
            ' and is disabled too.
            If trd1 = 0 And trh1 = 0 Then
                FenCal.total.Text = "/"
                FenCal.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each shown operand gets the prefix nombrechiffre followed
            ' by " x"; a nombrechiffre of 10 gives "10 x". Rows two and three get it only when
            ' their neighbour exists, so "/" rows keep no prefix.
            If chiffremultiple = 1 Then
                FenCal.m1.Text = nombrechiffre & " x"
                FenCal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    FenCal.m3.Text = nombrechiffre & " x"
                    FenCal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    FenCal.m5.Text = nombrechiffre & " x"
                    FenCal.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        'position de gauche du socle'
        If trg1 = 0 Then

            ' Left-side attempt, reached only when the right-side scan snapped nothing. The scan
            ' is the same, but the target spot is 30 pixels left of the placed piece and that
            ' piece's g edge is consulted.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    ' Loop through all the controls in Panel1.  
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a placed piece at Top 100, Left 200 and a release at
                                ' Top 95, Left 178 give differences -5 and 8, both within 10, so
                                ' the piece snaps to Top 100, Left 170.
                                If triangle8_4.Top - (ctrl.Top) <= 10 And triangle8_4.Top - (ctrl.Top) >= -10 And triangle8_4.Left - (ctrl.Left - 30) <= 10 And triangle8_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 2 or 4 accepts this left join. chiffreg is kept in
                                    ' chiffre2g, which is paired with chiffre1d in row one.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg 'correspond à la position de gauche pour couleur = 2 '
                                        triangle8_4.Top = ctrl.Top
                                        triangle8_4.Left = ctrl.Left - 30
                                        triangle8_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here within this handler and is not
                                        ' cleared at its start, so it stays 1 after later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' With the piece snapped left, look exactly 30 pixels further left for a placed piece
            ' whose d edge has colour 3 or 4; its number becomes chiffre3d.
            If trg2 = 1 Then 'position de gauche'

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        ' Loop through all the controls in Panel1.  
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: triangle8_4 at Left 170 matches a placed piece at
                                    ' Left 140 on the same Top.
                                    If triangle8_4.Left - 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece above is checked exactly as in the right-side path, exactly 53 pixels up
            ' through its b edge, and feeds chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        ' Loop through all the controls in Panel1.  
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle8_4.Top - 53 = ctrl3.Top And triangle8_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' si le triangle8_4 n'est pas en face d'un triangle de couleur = a0, alors triangle8_4 retourne en place ainsi que son socle.
            For h = 1 To 61
                ' The same overlap guard as in the right-side path, now run against the
                ' left-snapped position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' Loop through all the controls in Panel1.  
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next



            ' The window for a left-side snap pairs differently from the right-side one: chiffre2g
            ' with chiffre1d, chiffre3d with chiffre1g and chiffre4b with chiffre1h. The operator
            ' and ordering rules are the same.
            If trg2 = 1 Then
                Dim FenCal2 As New calculseul
                FenCal2.Show()
                If operation = 1 Then
                    FenCal2.chiffre1.Text = chiffre2g
                    FenCal2.chiffre2.Text = chiffre1d
                    FenCal2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            FenCal2.chiffre1.Text = chiffre2g
                            FenCal2.chiffre2.Text = chiffre1d
                        Else
                            FenCal2.chiffre1.Text = chiffre1d
                            FenCal2.chiffre2.Text = chiffre2g
                        End If
                        FenCal2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                FenCal2.chiffre1.Text = chiffre2g
                                FenCal2.chiffre2.Text = chiffre1d
                            Else
                                FenCal2.chiffre1.Text = chiffre1d
                                FenCal2.chiffre2.Text = chiffre2g
                            End If
                            FenCal2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    FenCal2.chiffre1.Text = chiffre2g
                                    FenCal2.chiffre2.Text = chiffre1d
                                Else
                                    FenCal2.chiffre1.Text = chiffre1d
                                    FenCal2.chiffre2.Text = chiffre2g
                                End If
                                FenCal2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two here pairs the left neighbour's d number with this piece's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        FenCal2.chiffre3.Text = chiffre3d
                        FenCal2.chiffre4.Text = chiffre1g
                        FenCal2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                FenCal2.chiffre3.Text = chiffre3d
                                FenCal2.chiffre4.Text = chiffre1g
                            Else
                                FenCal2.chiffre3.Text = chiffre1g
                                FenCal2.chiffre4.Text = chiffre3d
                            End If
                            FenCal2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    FenCal2.chiffre3.Text = chiffre3d
                                    FenCal2.chiffre4.Text = chiffre1g
                                Else
                                    FenCal2.chiffre3.Text = chiffre1g
                                    FenCal2.chiffre4.Text = chiffre3d
                                End If
                                FenCal2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        FenCal2.chiffre3.Text = chiffre3d
                                        FenCal2.chiffre4.Text = chiffre1g
                                    Else
                                        FenCal2.chiffre3.Text = chiffre1g
                                        FenCal2.chiffre4.Text = chiffre3d
                                    End If
                                    FenCal2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row three reuses chiffre4b from the piece above against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        FenCal2.chiffre5.Text = chiffre4b
                        FenCal2.chiffre6.Text = chiffre1h
                        FenCal2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                FenCal2.chiffre5.Text = chiffre4b
                                FenCal2.chiffre6.Text = chiffre1h
                            Else
                                FenCal2.chiffre5.Text = chiffre1h
                                FenCal2.chiffre6.Text = chiffre4b
                            End If
                            FenCal2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    FenCal2.chiffre5.Text = chiffre4b
                                    FenCal2.chiffre6.Text = chiffre1h
                                Else
                                    FenCal2.chiffre5.Text = chiffre1h
                                    FenCal2.chiffre6.Text = chiffre4b
                                End If
                                FenCal2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        FenCal2.chiffre5.Text = chiffre4b
                                        FenCal2.chiffre6.Text = chiffre1h
                                    Else
                                        FenCal2.chiffre5.Text = chiffre1h
                                        FenCal2.chiffre6.Text = chiffre4b
                                    End If
                                    FenCal2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing rows and the total are blanked with "/" and disabled, as in the
                ' right-side window.
                If trd2 = 0 Then
                    FenCal2.chiffre3.Text = "/"
                    FenCal2.chiffre4.Text = "/"
                    FenCal2.resultat2.Text = "/"
                    FenCal2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    FenCal2.chiffre5.Text = "/"
                    FenCal2.chiffre6.Text = "/"
                    FenCal2.resultat3.Text = "/"
                    FenCal2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    FenCal2.total.Text = "/"
                    FenCal2.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule, applied to rows two and three only
                ' when trd2 or trh2 is set.
                If chiffremultiple = 1 Then
                    FenCal2.m1.Text = nombrechiffre & " x"
                    FenCal2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        FenCal2.m3.Text = nombrechiffre & " x"
                        FenCal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        FenCal2.m5.Text = nombrechiffre & " x"
                        FenCal2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        '''''''''''''''''''''''''''''''''''''''''''
        'position du bas gauche.
        If trg1 = 0 And trg2 = 0 Then

            ' Below attempt, reached only when neither side snapped. The target is 53 pixels under
            ' a placed piece in the same column, joined through that piece's b edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    ' Loop through all the controls in Panel1.  
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is again 10 pixels on each axis, this time around
                                ' Top + 53. Example: a piece at Top 100, Left 200 and a release at
                                ' Top 160, Left 195 give 160 - 100 - 53 = 7 and -5, so the piece
                                ' snaps to Top 153, Left 200.
                                If triangle8_4.Top - (ctrl.Top) - 53 <= 10 And triangle8_4.Top - (ctrl.Top) - 53 >= -10 And triangle8_4.Left - (ctrl.Left) <= 10 And triangle8_4.Left - (ctrl.Left) >= -10 Then
                                    ' Colour 1 or 4 accepts. chiffreb goes to chiffre2b, which is
                                    ' paired with chiffre1h in row one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle8_4.Top = ctrl.Top + 53
                                        triangle8_4.Left = ctrl.Left
                                        triangle8_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this position the extra neighbours are beside the piece, not above it. First
            ' comes a placed piece exactly 30 pixels to the left, joined through its d edge with
            ' colour 3 or 4, whose number goes to chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        ' Loop through all the controls in Panel1.  
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_4.Left - 30 = ctrl2.Left And triangle8_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next comes a placed piece exactly 30 pixels to the right, joined through its g edge
            ' with colour 2 or 4, whose number goes to chiffre4g and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        ' Loop through all the controls in Panel1.  
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_4.Left + 30 = ctrl3.Left And triangle8_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' si le triangle8_4 n'est pas en face d'un triangle de couleur = a0, alors triangle8_4 retourne en place ainsi que son socle.
            For h = 1 To 61
                ' The same overlap guard, run against the below-snapped position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' Loop through all the controls in Panel1.  
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next



            ' The window for a below snap pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim FenCal3 As New calculseul
                FenCal3.Show()
                If operation = 1 Then
                    FenCal3.chiffre1.Text = chiffre2b
                    FenCal3.chiffre2.Text = chiffre1h
                    FenCal3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            FenCal3.chiffre1.Text = chiffre2b
                            FenCal3.chiffre2.Text = chiffre1h
                        Else
                            FenCal3.chiffre1.Text = chiffre1h
                            FenCal3.chiffre2.Text = chiffre2b
                        End If
                        FenCal3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                FenCal3.chiffre1.Text = chiffre2b
                                FenCal3.chiffre2.Text = chiffre1h
                            Else
                                FenCal3.chiffre1.Text = chiffre1h
                                FenCal3.chiffre2.Text = chiffre2b
                            End If
                            FenCal3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    FenCal3.chiffre1.Text = chiffre2b
                                    FenCal3.chiffre2.Text = chiffre1h
                                Else
                                    FenCal3.chiffre1.Text = chiffre1h
                                    FenCal3.chiffre2.Text = chiffre2b
                                End If
                                FenCal3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two pairs the left neighbour's d number with this piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        FenCal3.chiffre3.Text = chiffre3d
                        FenCal3.chiffre4.Text = chiffre1g
                        FenCal3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                FenCal3.chiffre3.Text = chiffre3d
                                FenCal3.chiffre4.Text = chiffre1g
                            Else
                                FenCal3.chiffre3.Text = chiffre1g
                                FenCal3.chiffre4.Text = chiffre3d
                            End If
                            FenCal3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    FenCal3.chiffre3.Text = chiffre3d
                                    FenCal3.chiffre4.Text = chiffre1g
                                Else
                                    FenCal3.chiffre3.Text = chiffre1g
                                    FenCal3.chiffre4.Text = chiffre3d
                                End If
                                FenCal3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        FenCal3.chiffre3.Text = chiffre3d
                                        FenCal3.chiffre4.Text = chiffre1g
                                    Else
                                        FenCal3.chiffre3.Text = chiffre1g
                                        FenCal3.chiffre4.Text = chiffre3d
                                    End If
                                    FenCal3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row three pairs the right neighbour's g number with this piece's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        FenCal3.chiffre5.Text = chiffre4g
                        FenCal3.chiffre6.Text = chiffre1d
                        FenCal3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                FenCal3.chiffre5.Text = chiffre4g
                                FenCal3.chiffre6.Text = chiffre1d
                            Else
                                FenCal3.chiffre5.Text = chiffre1d
                                FenCal3.chiffre6.Text = chiffre4g
                            End If
                            FenCal3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    FenCal3.chiffre5.Text = chiffre4g
                                    FenCal3.chiffre6.Text = chiffre1d
                                Else
                                    FenCal3.chiffre5.Text = chiffre1d
                                    FenCal3.chiffre6.Text = chiffre4g
                                End If
                                FenCal3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        FenCal3.chiffre5.Text = chiffre4g
                                        FenCal3.chiffre6.Text = chiffre1d
                                    Else
                                        FenCal3.chiffre5.Text = chiffre1d
                                        FenCal3.chiffre6.Text = chiffre4g
                                    End If
                                    FenCal3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing rows and the total are blanked and disabled, as in the other two
                ' windows.
                If trd3 = 0 Then
                    FenCal3.chiffre3.Text = "/"
                    FenCal3.chiffre4.Text = "/"
                    FenCal3.resultat2.Text = "/"
                    FenCal3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    FenCal3.chiffre5.Text = "/"
                    FenCal3.chiffre6.Text = "/"
                    FenCal3.resultat3.Text = "/"
                    FenCal3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    FenCal3.total.Text = "/"
                    FenCal3.total.Enabled = False
                End If

                ' The multiplier prefix is applied to rows two and three only when trd3 or trh3 is
                ' set.
                If chiffremultiple = 1 Then
                    FenCal3.m1.Text = nombrechiffre & " x"
                    FenCal3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        FenCal3.m3.Text = nombrechiffre & " x"
                        FenCal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        FenCal3.m5.Text = nombrechiffre & " x"
                        FenCal3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No attempt snapped, for instance because the release was too far from every placed piece
        ' or not above the socle line. The piece goes back to triangle8_1's position; this handler
        ' never disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle8_4.Top = triangle8_1.Top
            triangle8_4.Left = triangle8_1.Left
        End If

        ' Any snap that survived all its checks adds one to compteurtriangle and shows it in
        ' compteur. Every refusal exits earlier, so refused drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
