' Handles the mouse release on the piece triangle23_1. A right click swaps it for its alternate,
' triangle23_2. A left release tries to snap it against an already placed piece in Panel1, testing
' three anchor positions in order: right of a piece, left of a piece, then above a piece. Each
' anchor is accepted through a colour code (couleur1 → couleur_triangle → couleur) and supplies an
' edge number (chiffre → chiffrage → chiffred/g/h). After a snap, exact-offset checks for other
' neighbours and an overlap guard run; any mismatch returns the piece to triangle23_2's position.
' On success a calculseul form is filled with one number pair per matched edge, and the
' placed-piece counter goes up.
Imports System.Math
Partial Public Class jeua4
    ''' <summary>
    ''' Nothing is returned; every outcome lands in shared fields, in this control's position and
    ''' Enabled state, or in a new calculseul window. Exit Sub is the rejection path throughout, so
    ''' code placed at the end runs only when every check passed or no anchor was found.
    ''' </summary>
    Private Sub triangle23_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_1.MouseUpEvent
        ' A right click hides this piece and brings its alternate, triangle23_2, to the front. The
        ' rest of the handler does not run afterwards.
        If e.button = 2 Then
            triangle23_1.Visible = False
            triangle23_2.Visible = True
            triangle23_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Other buttons apart from the right one, which
        ' already exited above, leave _mouseDown as it is but still run the placement checks
        ' below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '-----------------------------------------------------------------------------------------------------------------------
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge numbers. chiffre1g is the left edge, chiffre1d the right edge and
        ' chiffre1b the bottom edge. Each is paired in the calculseul form with the number of
        ' whichever neighbour touches that edge.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 3

        ' First anchor: a placed control that this piece was dropped just to the right of. Names
        ' triangle1_2 to triangle61_6 with even suffixes are built, and each is looked up by
        ' scanning every control in Panel1, giving 183 passes over the panel. Names no control
        ' carries match nothing.
        For a = 1 To 61
            '-----------------------------------------------------------------calcul a gauche
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Anchors must be placed (disabled) and must have a Top more than one
                        ' piece height (triangle1_1.Height) above socle1.Top. The later neighbour
                        ' checks do not apply this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle17_4 yields the key coul17_4d. The suffix d selects that
                            ' control's right edge, which faces this piece's left edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so the colour lookup travels through these shared fields.
                            ' chiffre, chiffrage and chiffred/chiffreg/chiffreh work the same way
                            ' below.
                            couleur_triangle()
                            ' The window is ±10 px on both axes around (ctrl.Top, ctrl.Left + 30).
                            ' Example: ctrl at Top 200, Left 310 and the piece dropped at Top 205,
                            ' Left 342 give differences of 5 and 2, so the piece snaps to Top 200,
                            ' Left 340.
                            If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= -10 And _
                                    triangle23_1.Left - (ctrl.Left + 30) <= 10 And triangle23_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 accept contact on a right edge. Any other code
                                ' rejects the drop at once, even if a later control would have
                                ' matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping writes exact coordinates. The neighbour and overlap
                                    ' scans that follow rely on this, because they compare
                                    ' positions with exact equality.
                                    triangle23_1.Top = ctrl.Top
                                    triangle23_1.Left = ctrl.Left + 30
                                    ' Enabled = False marks the piece as placed, which is the same
                                    ' test these scans apply to every other piece.
                                    triangle23_1.Enabled = False
                                    ' The scan continues after a match. If two placed controls
                                    ' both fall inside the window, the last one in scan order
                                    ' decides the final position and the value of chiffre2d.
                                    trg1 = 1
                                Else
                                    ' The piece is sent back to where triangle23_2 sits, so both
                                    ' variants share one home position. No flag or counter is
                                    ' touched because the handler ends here.
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        '--------------------------------------------triangle du haut
        If trg1 = 1 Then
            ' Side edge after a left-neighbour snap: a placed piece exactly 30 px further right at
            ' the same Top. Because equality is exact, only a piece whose coordinates line up to
            ' the pixel with the snapped position counts.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix g reads that neighbour's left edge, which meets this
                                ' piece's right edge (chiffre1d).
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_1.Left + 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept a left-edge contact, just as 2 and 4
                                    ' accept right edges and 1 and 4 accept top edges. Within this
                                    ' handler, code 4 is accepted on every edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        ' Unlike the anchor rejection, this path re-enables the
                                        ' piece, which undoes the Enabled = False set when it
                                        ' snapped.
                                        triangle23_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' -----------------------------------------------------------------------------------------------tout en haut
        If trg1 = 1 Then
            ' Bottom edge: a placed piece exactly 53 px lower at the same Left, whose top edge
            ' (suffix h) meets this piece's bottom edge. Codes 1 or 4 accept it, and its number
            ' goes into chiffre4h.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        triangle23_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '------------------------------------------------------------debloquage si erreur de chiffre
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself: it is disabled
                            ' after snapping, and its own name, triangle23_1, falls within the
                            ' odd-suffix names scanned here.
                            If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                triangle23_1.Enabled = True
                                triangle23_1.Top = triangle23_2.Top
                                triangle23_1.Left = triangle23_2.Left
                                triangle23_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '--------------------------------------------------calculseul pour vérifié cascade haut

        If trg1 = 1 Then
            ' A successful left-neighbour snap opens a new calculseul window. It is shown before
            ' its fields are filled, and every snapping release creates another instance.
            Dim c As New calculseul
            c.Show()

            ' Row 1 pairs the anchor's right-edge number chiffre2d with this piece's left edge.
            ' operation picks the sign: 1 keeps the order with +, 2 and 4 put the larger number
            ' first, and 3 orders the two at random. Any other value leaves the sign and numbers
            ' unset.
            If operation = 1 Then
                c.chiffre1.Text = chiffre2d
                c.chiffre2.Text = chiffre1g
                c.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first, so a subtraction or division never begins with the
                ' smaller number. Example: chiffre2d 5 and chiffre1g 7 give 7 - 5. When the values
                ' are equal the Else branch is taken, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with roughly even
                ' odds, and either factor may come first. Randomize reseeds from the system timer
                ' on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = ":"
            End If
            '--------------------------------------------------------------------
            If trd1 = 1 Then
                If operation = 1 Then
                    c.chiffre3.Text = chiffre3g
                    c.chiffre4.Text = chiffre1d
                    c.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = ":"
                End If
            End If
            '----------------------------------------------------------------------
            If trh1 = 1 Then
                If operation = 1 Then
                    c.chiffre5.Text = chiffre4h
                    c.chiffre6.Text = chiffre1b
                    c.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                    Else
                        c.chiffre5.Text = chiffre1b
                        c.chiffre6.Text = chiffre4h
                    End If
                    c.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                    Else
                        c.chiffre5.Text = chiffre1b
                        c.chiffre6.Text = chiffre4h
                    End If
                    c.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                    Else
                        c.chiffre5.Text = chiffre1b
                        c.chiffre6.Text = chiffre4h
                    End If
                    c.signe3.Text = ":"
                End If
            End If
            '--------------------------------------------------------------------------
            If trd1 = 0 Then
                c.chiffre3.Text = "/"
                c.chiffre4.Text = "/"
                c.resultat2.Text = "/"
                c.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c.chiffre5.Text = "/"
                c.chiffre6.Text = "/"
                c.resultat3.Text = "/"
                c.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are empty, leaving row 1 as the
            ' single calculation.
            If trd1 = 0 And trh1 = 0 Then
                c.total.Text = "/"
                c.total.Enabled = False
            End If
            '---affichage multiple d'un nombre
            If chiffremultiple = 1 Then
                c.m1.Text = nombrechiffre & " x"
                c.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c.m3.Text = nombrechiffre & " x"
                    c.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c.m5.Text = nombrechiffre & " x"
                    c.m6.Text = nombrechiffre & " x"
                End If
            End If
            '---------------------------------------------------------------------------------
        End If
        '------------------------------------------------------------------------------debut du triangle à droite
        If trg1 = 0 Then

            For a = 1 To 61
                '-----------------------------------------------------------------calcul a droite
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Top 200, Left 310 makes the target Left 280. A
                                ' drop at Top 196, Left 285 gives differences of -4 and 5, so the
                                ' piece snaps to Top 200, Left 280.
                                If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= -10 And _
                                        triangle23_1.Left - (ctrl.Left - 30) <= 10 And triangle23_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_1.Top = ctrl.Top
                                        triangle23_1.Left = ctrl.Left - 30
                                        triangle23_1.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 records that this release ended with the
                                        ' piece placed to the left of its anchor.
                                        gauche = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '--------------------------------------------triangle du haut

            If trg2 = 1 Then
                ' Side edge after a right-neighbour snap: a placed piece exactly 30 px further
                ' left at the same Top. Its right edge (suffix d, codes 2 or 4) meets this piece's
                ' left edge, and its number goes into chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' -----------------------------------------------------------------------------------------------tout en haut
            If trg2 = 1 Then
                ' This is the same bottom-edge check as after a left-neighbour snap, feeding
                ' chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------------------------debloquage si erreur de chiffre
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                    triangle23_1.Enabled = True
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    triangle23_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------------calculseul pour triangle de droite
            If trg2 = 1 Then
                Dim c As New calculseul
                c.Show()

                If operation = 1 Then
                    c.chiffre1.Text = chiffre2g
                    c.chiffre2.Text = chiffre1d
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = ":"
                End If
                '--------------------------------------------------------------------
                If trd2 = 1 Then
                    If operation = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"
                    End If
                End If
                '----------------------------------------------------------------------
                If trh2 = 1 Then
                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = ":"
                    End If
                End If
                '--------------------------------------------------------------------------
                If trd2 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                '---affichage multiple d'un nombre
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            '-------------------------------------------------------------------------------fin du triangle à droite
        End If
        ' -------------------------------------------------------------------------------------------debut triangle en bas

        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                '-----------------------------------------------------------------calcul en bas
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 centres the ±10 px window on ctrl.Top - 53. Example:
                                ' ctrl at Top 253, Left 310 and the piece at Top 196, Left 305
                                ' give 196 - 253 + 53 = -4 and -5, so the piece snaps to Top 200,
                                ' Left 310.
                                If triangle23_1.Top - ctrl.Top + 53 <= 10 And triangle23_1.Top - ctrl.Top + 53 >= -10 And _
                                        triangle23_1.Left - ctrl.Left <= 10 And triangle23_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is placed exactly 53 px above the anchor, the
                                        ' same vertical step the bottom-edge checks in the other
                                        ' paths expect.
                                        triangle23_1.Top = ctrl.Top - 53
                                        triangle23_1.Left = ctrl.Left
                                        triangle23_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '--------------------------------------------triangle du haut

            If trg3 = 1 Then
                ' After this snap, the side checks look left first (suffix d into chiffre3d) and
                ' then right (suffix g into chiffre3g). Both set the same flag, trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' -----------------------------------------------------------------------------------------------tout en haut
            If trg3 = 1 Then
                ' Right neighbour for a piece snapped above another: a placed piece exactly 30 px
                ' to the right at the same Top, read through its left edge (suffix g, codes 3 or
                ' 4).
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_1.Left + 30 = ctrl3.Left And triangle23_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------------------------debloquage si erreur de chiffre
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                    triangle23_1.Enabled = True
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    triangle23_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------------calculseul pour triangle du bas
            If trg3 = 1 Then
                ' Row 1 pairs the lower piece's top-edge number chiffre2h with this piece's bottom
                ' edge chiffre1b. Row 2 uses chiffre3d with chiffre1g.
                Dim c As New calculseul
                c.Show()

                If operation = 1 Then
                    c.chiffre1.Text = chiffre2h
                    c.chiffre2.Text = chiffre1b
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        c.chiffre1.Text = chiffre2h
                        c.chiffre2.Text = chiffre1b
                    Else
                        c.chiffre1.Text = chiffre1b
                        c.chiffre2.Text = chiffre2h
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2h
                        c.chiffre2.Text = chiffre1b
                    Else
                        c.chiffre1.Text = chiffre1b
                        c.chiffre2.Text = chiffre2h
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        c.chiffre1.Text = chiffre2h
                        c.chiffre2.Text = chiffre1b
                    Else
                        c.chiffre1.Text = chiffre1b
                        c.chiffre2.Text = chiffre2h
                    End If
                    c.signe1.Text = ":"
                End If
                '--------------------------------------------------------------------
                If trd3 = 1 Then
                    If operation = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"
                    End If
                End If
                '----------------------------------------------------------------------
                If trh3 = 1 Then
                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = ":"
                    End If
                End If
                '--------------------------------------------------------------------------
                If trd3 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                '---affichage multiple d'un nombre
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        '--------------------------------------------------------------------------------------------------fin triangle bas
        '-----------------------------------------------------------------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found inside any tolerance window, so the piece returns to triangle23_2's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_1.Top = triangle23_2.Top
            triangle23_1.Left = triangle23_2.Left
            Exit Sub
        End If
    End Sub


End Class
