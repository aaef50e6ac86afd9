Option Explicit On
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the drop of tile triangle20_5. It tries three ways to attach the tile to a tile
    ''' already on the board: first to a placed tile on its left, then on its right, then below it.
    ''' The first way that finds a nearby tile decides where the tile snaps. The other sides are
    ''' then checked by exact position. Any colour mismatch or overlap sends the tile back to where
    ''' triangle20_2 sits and ends the handler, with no exercise window and no count.
    ''' </summary>
    Private Sub triangle20_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_5.MouseUpEvent


        ' A right click hides this tile and shows triangle20_6 in front. The placement checks below
        ' do not run.
        If e.button = 2 Then
            triangle20_5.Visible = False
            triangle20_6.Visible = True
            triangle20_6.BringToFront()
            Exit Sub

        End If
        ' Only a left-button release clears _mouseDown. A right click leaves it as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These flags are fields and keep their values between drops, so they must be cleared
        ' before any scan. trgN marks an anchor found by attempt N, trdN a side neighbour, and
        ' trhN a neighbour below. They also decide which rows of the exercise window get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values on this tile's left (g), right (d) and bottom (b) sides. Each exercise
        ' pairs one of them with the value read from the touching side of a neighbour.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1b = 1


        ' Builds every name from triangle1_2 to triangle61_6 with an even second number and looks
        ' each one up in Panel1. Each name costs a full pass over Panel1.Controls. Odd-numbered
        ' tiles such as this one are never anchors; they are only checked for overlap further
        ' down.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & (a) & "_" & (b) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                For Each ctrl In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                    If ctrl.Name = triangle Then
                        ' Placed tiles are disabled, so Enabled = False selects tiles already on
                        ' the board. The Top test keeps out tiles whose top is within one tile
                        ' height (triangle1_1.Height) of socle1's top, or lower.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'LES TRIANGLES PAS ENCORE EN PLACE
                            ' Mid from position 9 drops the 8 letters of "triangle". For example
                            ' "triangle12_4" gives "12_4", so couleur1 becomes "coul12_4d". The
                            ' length 12 only needs to cover the rest of the name. The suffix d
                            ' picks the candidate's right side, which faces the dropped tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                            ' couleur_triangle runs for every candidate before the position test.
                            ' That way couleur, when read, always belongs to the name currently in
                            ' couleur1.
                            couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                            ' Snap window: the dropped tile must be within 10 px vertically of the
                            ' candidate and within 10 px of a spot 30 px to its right. Example: a
                            ' candidate at Left 100, Top 200 accepts drops with Left 120 to 140
                            ' and Top 190 to 210.
                            If (triangle20_5.Top - ctrl.Top) <= 10 And (triangle20_5.Top - ctrl.Top) >= -10 And (triangle20_5.Left - (ctrl.Left + 30)) <= 10 And (triangle20_5.Left - (ctrl.Left + 30)) >= -10 Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                ' On a right side only colours 3 and 4 are accepted. Colour 4 is
                                ' in the accepted list of every side.
                                If couleur = 3 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                    chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                    'application des resultats
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the later side
                                    ' checks use plain equality instead of a 10 px window.
                                    ' Disabling the tile marks it as placed for later drops.
                                    triangle20_5.Top = ctrl.Top
                                    triangle20_5.Left = ctrl.Left + 30
                                    triangle20_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The first nearby candidate with a wrong colour ends the
                                    ' drop, even if a later name in the scan would have matched.
                                    ' The tile has not been disabled on this path, so Enabled is
                                    ' left alone.
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile snapped, look for a placed tile exactly 30 px to its right. Its left side
        ' (g) must carry colour 1 or 4, and its value goes to chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & (c) & "_" & (d) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                    For Each ctrl2 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                If (triangle20_5.Left + 30) = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                    If couleur = 1 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                        chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                        'application des resultats
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On this path the snap has already disabled the tile, so
                                        ' it is re-enabled before being sent back.
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        triangle20_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A placed tile exactly 53 px lower at the same Left is the neighbour below. Its top side
        ' (h) must carry colour 2 or 4. Unlike the anchor scan, these side scans do not test the
        ' position against socle1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                    For Each ctrl3 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                If (triangle20_5.Top + 53) = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                    If couleur = 2 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                        chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                        'application des resultats
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        triangle20_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap check against odd-numbered tiles (second number 1, 3 or 5). By now this tile is
        ' itself disabled and sits at its own position, so its name must be excluded or every drop
        ' would bounce back.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & (h) & "_" & (i) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                For Each ctrl4 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                            ' Only an exact match of Top and Left counts as an overlap.
                            If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                triangle20_5.Enabled = True
                                triangle20_5.Top = triangle20_2.Top
                                triangle20_5.Left = triangle20_2.Left
                                triangle20_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Opens one exercise window per accepted drop. Row 1 pairs the left neighbour's right
        ' value with this tile's left value. Row 2 pairs the right neighbour's left value with
        ' this tile's right value. Row 3 pairs the lower tile's top value with this tile's bottom
        ' value.
        If trg1 = 1 Then
            Dim couche1 = New calculseul()
            couche1.Show()
            ' operation selects the exercise kind: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves the row's labels as the form set them.
            If operation = 1 Then
                couche1.chiffre1.Text = (chiffre2d)
                couche1.chiffre2.Text = (chiffre1g)
                couche1.signe1.Text = ("+")
            ElseIf operation = 2 Then
                ' The larger value goes first so the subtraction never goes below zero: 3 and 7
                ' give "7 - 3". On equal values the order makes no difference.
                If chiffre2d > chiffre1g Then
                    couche1.chiffre1.Text = chiffre2d
                    couche1.chiffre2.Text = (chiffre1g)
                Else
                    couche1.chiffre1.Text = (chiffre1g)
                    couche1.chiffre2.Text = (chiffre2d)
                End If
                couche1.signe1.Text = ("-")
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal chance. It only flips the order of the factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    couche1.chiffre1.Text = (chiffre2d)
                    couche1.chiffre2.Text = (chiffre1g)
                Else
                    couche1.chiffre1.Text = (chiffre1g)
                    couche1.chiffre2.Text = (chiffre2d)
                End If
                couche1.signe1.Text = ("x")
            ElseIf operation = 4 Then
                ' The larger value is written as the dividend, e.g. 2 and 6 give "6 : 2".
                If chiffre2d > chiffre1g Then
                    couche1.chiffre1.Text = (chiffre2d)
                    couche1.chiffre2.Text = (chiffre1g)
                Else
                    couche1.chiffre1.Text = (chiffre1g)
                    couche1.chiffre2.Text = (chiffre2d)
                End If
                couche1.signe1.Text = ":"

            End If

            ' chiffre3g and chiffre4h are fields that keep values from earlier drops. The flags
            ' are what make sure they are only read when this drop set them.
            If trd1 = 1 Then
                If operation = 1 Then
                    couche1.chiffre3.Text = (chiffre3g)
                    couche1.chiffre4.Text = (chiffre1d)
                    couche1.signe2.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        couche1.chiffre3.Text = (chiffre3g)
                        couche1.chiffre4.Text = (chiffre1d)
                    Else
                        couche1.chiffre3.Text = (chiffre1d)
                        couche1.chiffre4.Text = (chiffre3g)
                    End If
                    couche1.signe2.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        couche1.chiffre3.Text = (chiffre3g)
                        couche1.chiffre4.Text = (chiffre1d)
                    Else
                        couche1.chiffre3.Text = (chiffre1d)
                        couche1.chiffre4.Text = (chiffre3g)
                    End If
                    couche1.signe2.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        couche1.chiffre3.Text = (chiffre3g)
                        couche1.chiffre4.Text = (chiffre1d)
                    Else
                        couche1.chiffre3.Text = (chiffre1d)
                        couche1.chiffre4.Text = (chiffre3g)
                    End If
                    couche1.signe2.Text = ":"

                End If
            End If
            If trh1 = 1 Then
                If operation = 1 Then
                    couche1.chiffre5.Text = (chiffre4h)
                    couche1.chiffre6.Text = (chiffre1b)
                    couche1.signe3.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        couche1.chiffre5.Text = (chiffre4h)
                        couche1.chiffre6.Text = (chiffre1b)
                    Else
                        couche1.chiffre5.Text = (chiffre1b)
                        couche1.chiffre6.Text = (chiffre4h)
                    End If
                    couche1.signe3.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        couche1.chiffre5.Text = (chiffre4h)
                        couche1.chiffre6.Text = (chiffre1b)
                    Else
                        couche1.chiffre5.Text = (chiffre1b)
                        couche1.chiffre6.Text = (chiffre4h)
                    End If
                    couche1.signe3.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        couche1.chiffre5.Text = (chiffre4h)
                        couche1.chiffre6.Text = (chiffre1b)
                    Else
                        couche1.chiffre5.Text = (chiffre1b)
                        couche1.chiffre6.Text = (chiffre4h)
                    End If
                    couche1.signe3.Text = (":")

                End If
            End If
            ' Rows without a neighbour show "/" and their result box is disabled, so the form only
            ' asks for the rows that exist.
            If trd1 = 0 Then
                couche1.chiffre3.Text = ("/")
                couche1.chiffre4.Text = ("/")
                couche1.resultat2.Text = ("/")
                couche1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                couche1.chiffre5.Text = ("/")
                couche1.chiffre6.Text = ("/")
                couche1.resultat3.Text = ("/")
                couche1.resultat3.Enabled = False
            End If

            ' With only the first row filled there is nothing to total, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                couche1.total.Text = ("/")
                couche1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x". The m labels of rows shown as "/" are left untouched.
            If chiffremultiple = 1 Then
                couche1.m1.Text = (nombrechiffre) & " x"
                couche1.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    couche1.m3.Text = (nombrechiffre) & " x"
                    couche1.m4.Text = (nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    couche1.m5.Text = (nombrechiffre) & " x"
                    couche1.m6.Text = (nombrechiffre) & " x"
                End If

            End If
        End If
        ' Second attempt, run only when no left anchor was found. The placed tile lies to the
        ' right, so the dropped tile must be near a spot 30 px to its left. The anchor's left side
        ' (g) must be 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a) & "_" & (b) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE
                    For Each ctrl In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                ' Same 10 px window, mirrored. Example: a candidate at Left 100,
                                ' Top 200 accepts drops with Left 60 to 80 and Top 190 to 210.
                                If (triangle20_5.Top - ctrl.Top) <= 10 And (triangle20_5.Top - ctrl.Top) >= -10 And (triangle20_5.Left - (ctrl.Left - 30)) <= 10 And (triangle20_5.Left - (ctrl.Left - 30)) >= -10 Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                    If couleur = 1 Or couleur = 4 Then ' 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                        chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTAE
                                        'application des resultats
                                        chiffre2g = chiffreg
                                        triangle20_5.Top = ctrl.Top
                                        triangle20_5.Left = ctrl.Left - 30
                                        triangle20_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1 'pour empecher la reversibilite vers la gauche
                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Other side for this anchor: a placed tile exactly 30 px to the left, whose right
            ' side (d) must be 3 or 4. Its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                        For Each ctrl2 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                    couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                    If (triangle20_5.Left - 30) = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                        If couleur = 3 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                            chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                            'application des resultats
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                        For Each ctrl3 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                    couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                    If (triangle20_5.Top + 53) = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                        If couleur = 2 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                            chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                            'application des resultats
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap check as after the first attempt, now against the position snapped to
            ' the right-hand anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                    For Each ctrl4 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Here this tile's right value (chiffre1d) pairs with the anchor's left value, and its
            ' left value (chiffre1g) with the neighbour on the left.
            If trg2 = 1 Then
                Dim couche2 = New calculseul()
                couche2.Show()
                If operation = 1 Then
                    couche2.chiffre1.Text = (chiffre2g)
                    couche2.chiffre2.Text = (chiffre1d)
                    couche2.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        couche2.chiffre1.Text = (chiffre2g)
                        couche2.chiffre2.Text = (chiffre1d)
                    Else
                        couche2.chiffre1.Text = (chiffre1d)
                        couche2.chiffre2.Text = (chiffre2g)
                    End If
                    couche2.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        couche2.chiffre1.Text = (chiffre2g)
                        couche2.chiffre2.Text = (chiffre1d)
                    Else
                        couche2.chiffre1.Text = (chiffre1d)
                        couche2.chiffre2.Text = (chiffre2g)
                    End If
                    couche2.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        couche2.chiffre1.Text = (chiffre2g)
                        couche2.chiffre2.Text = chiffre1d
                    Else
                        couche2.chiffre1.Text = (chiffre1d)
                        couche2.chiffre2.Text = (chiffre2g)
                    End If
                    couche2.signe1.Text = (":")

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        couche2.chiffre3.Text = (chiffre3d)
                        couche2.chiffre4.Text = (chiffre1g)
                        couche2.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            couche2.chiffre3.Text = (chiffre3d)
                            couche2.chiffre4.Text = (chiffre1g)
                        Else
                            couche2.chiffre3.Text = (chiffre1g)
                            couche2.chiffre4.Text = (chiffre3d)
                        End If
                        couche2.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            couche2.chiffre3.Text = (chiffre3d)
                            couche2.chiffre4.Text = (chiffre1g)
                        Else
                            couche2.chiffre3.Text = (chiffre1g)
                            couche2.chiffre4.Text = (chiffre3d)
                        End If
                        couche2.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            couche2.chiffre3.Text = chiffre3d
                            couche2.chiffre4.Text = chiffre1g
                        Else
                            couche2.chiffre3.Text = chiffre1g
                            couche2.chiffre4.Text = (chiffre3d)
                        End If
                        couche2.signe2.Text = (":")

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        couche2.chiffre5.Text = (chiffre4h)
                        couche2.chiffre6.Text = (chiffre1b)
                        couche2.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            couche2.chiffre5.Text = (chiffre4h)
                            couche2.chiffre6.Text = (chiffre1b)
                        Else
                            couche2.chiffre5.Text = (chiffre1b)
                            couche2.chiffre6.Text = (chiffre4h)
                        End If
                        couche2.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            couche2.chiffre5.Text = (chiffre4h)
                            couche2.chiffre6.Text = (chiffre1b)
                        Else
                            couche2.chiffre5.Text = (chiffre1b)
                            couche2.chiffre6.Text = (chiffre4h)
                        End If
                        couche2.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            couche2.chiffre5.Text = (chiffre4h)
                            couche2.chiffre6.Text = (chiffre1b)
                        Else
                            couche2.chiffre5.Text = (chiffre1b)
                            couche2.chiffre6.Text = (chiffre4h)
                        End If
                        couche2.signe3.Text = (":")

                    End If
                End If

                If trd2 = 0 Then
                    couche2.chiffre3.Text = ("/")
                    couche2.chiffre4.Text = ("/")
                    couche2.resultat2.Text = ("/")
                    couche2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    couche2.chiffre5.Text = ("/")
                    couche2.chiffre6.Text = ("/")
                    couche2.resultat3.Text = ("/")
                    couche2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    couche2.total.Text = ("/")
                    couche2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    couche2.m1.Text = (nombrechiffre) & " x"
                    couche2.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        couche2.m3.Text = (nombrechiffre) & " x"
                        couche2.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        couche2.m5.Text = (nombrechiffre) & " x"
                        couche2.m6.Text = (nombrechiffre) & " x"
                    End If

                End If
            End If
        End If
        ' Third attempt, run only when neither side found an anchor. The tile must sit about 53 px
        ' above a placed tile, and that tile's top side (h) must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a) & "_" & (b) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                    For Each ctrl In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                ' Example: a candidate at Left 100, Top 300 accepts drops with Top
                                ' 237 to 257 and Left 90 to 110, then snaps to Top 247, Left 100.
                                If (triangle20_5.Top - ctrl.Top + 53) <= 10 And (triangle20_5.Top - ctrl.Top + 53) >= -10 And (triangle20_5.Left - ctrl.Left) <= 10 And (triangle20_5.Left - ctrl.Left) >= -10 Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                    If couleur = 2 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                        chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                        'application des resultats
                                        chiffre2h = chiffreh
                                        triangle20_5.Top = ctrl.Top - 53
                                        triangle20_5.Left = ctrl.Left
                                        triangle20_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With a vertical anchor, side neighbours are looked for on both sides. A left one
            ' sets chiffre3d and a right one sets chiffre3g; both raise the same trd3 flag.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                        For Each ctrl2 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                    couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                    If (triangle20_5.Left - 30) = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                        If couleur = 3 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                            chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                            'application des resultats
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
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
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                        For Each ctrl3 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'LA COULEUR DOIT ETRE CELLE DU TRIANGLE POUR VERIFIER LE CHIFFRAGE DE CELUI-CI
                                    couleur_triangle()  'APPLICATION DU MODULE TRIANGLE
                                    If (triangle20_5.Left + 30) = ctrl3.Left And triangle20_5.Top = ctrl3.Top Then 'LE TRIANGLE1*1 ET LE TRIANGLE A TESTER SONT COOTINGUS A GAUCHE
                                        If couleur = 1 Or couleur = 4 Then 'LA COULEUR DE TRIANGLE EST CELLE DES CASES RECEVANT
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'CHARGEMENT EN memoire UNE VARIABLE DE CHIFFRAGE
                                            chiffrage() 'APPLICATION DU MODULE CHIFFRAGE QUI AJUSTERA LA VALEUR CORRESPONDANTE
                                            'application des resultats
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i) 'IDENTIFIER LES TRIANGLES A L'EMPLACEMENT DU HAUT GAUCHE

                    For Each ctrl4 In Panel1.Controls 'SCANNE DE TOUS LES CONTROLES POUR LOCALISER CHAQUE TRIANGLE
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'LES TRIANGLES PAS ENCORE EN PLACE
                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the top value of the tile below (chiffre2h) with this tile's bottom
            ' value (chiffre1b).
            If trg3 = 1 Then
                Dim couche3 = New calculseul()
                couche3.Show()
                If operation = 1 Then
                    couche3.chiffre1.Text = (chiffre2h)
                    couche3.chiffre2.Text = (chiffre1b)
                    couche3.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        couche3.chiffre1.Text = (chiffre2h)
                        couche3.chiffre2.Text = (chiffre1b)
                    Else
                        couche3.chiffre1.Text = (chiffre1b)
                        couche3.chiffre2.Text = (chiffre2h)
                    End If
                    couche3.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        couche3.chiffre1.Text = (chiffre2h)
                        couche3.chiffre2.Text = (chiffre1b)
                    Else
                        couche3.chiffre1.Text = (chiffre1b)
                        couche3.chiffre2.Text = (chiffre2h)
                    End If
                    couche3.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        couche3.chiffre1.Text = (chiffre2h)
                        couche3.chiffre2.Text = (chiffre1b)
                    Else
                        couche3.chiffre1.Text = (chiffre1b)
                        couche3.chiffre2.Text = (chiffre2h)
                    End If
                    couche3.signe1.Text = (":")

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        couche3.chiffre3.Text = (chiffre3d)
                        couche3.chiffre4.Text = (chiffre1g)
                        couche3.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            couche3.chiffre3.Text = (chiffre3d)
                            couche3.chiffre4.Text = (chiffre1g)
                        Else
                            couche3.chiffre3.Text = (chiffre1g)
                            couche3.chiffre4.Text = (chiffre3d)
                        End If
                        couche3.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            couche3.chiffre3.Text = (chiffre3d)
                            couche3.chiffre4.Text = (chiffre1g)
                        Else
                            couche3.chiffre3.Text = (chiffre1g)
                            couche3.chiffre4.Text = (chiffre3d)
                        End If
                        couche3.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            couche3.chiffre3.Text = (chiffre3d)
                            couche3.chiffre4.Text = (chiffre1g)
                        Else
                            couche3.chiffre3.Text = (chiffre1g)
                            couche3.chiffre4.Text = (chiffre3d)
                        End If
                        couche3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        couche3.chiffre5.Text = (chiffre4h)
                        couche3.chiffre6.Text = (chiffre1b)
                        couche3.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            couche3.chiffre5.Text = (chiffre4h)
                            couche3.chiffre6.Text = (chiffre1b)
                        Else
                            couche3.chiffre5.Text = (chiffre1b)
                            couche3.chiffre6.Text = (chiffre4h)
                        End If
                        couche3.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            couche3.chiffre5.Text = (chiffre4h)
                            couche3.chiffre6.Text = (chiffre1b)
                        Else
                            couche3.chiffre5.Text = (chiffre1b)
                            couche3.chiffre6.Text = (chiffre4h)
                        End If
                        couche3.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            couche3.chiffre5.Text = (chiffre4h)
                            couche3.chiffre6.Text = (chiffre1b)
                        Else
                            couche3.chiffre5.Text = (chiffre1b)
                            couche3.chiffre6.Text = (chiffre4h)
                        End If
                        couche3.signe3.Text = (":")

                    End If
                End If
                If trd3 = 0 Then
                    couche3.chiffre3.Text = ("/")
                    couche3.chiffre4.Text = ("/")
                    couche3.resultat2.Text = ("/")
                    couche3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    couche3.chiffre5.Text = ("/")
                    couche3.chiffre6.Text = ("/")
                    couche3.resultat3.Text = ("/")
                    couche3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    couche3.total.Text = ("/")
                    couche3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    couche3.m1.Text = (nombrechiffre) & " x"
                    couche3.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        couche3.m3.Text = (nombrechiffre) & " x"
                        couche3.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        couche3.m5.Text = (nombrechiffre) & " x"
                        couche3.m6.Text = (nombrechiffre) & " x"
                    End If

                End If
            End If
        End If

        ' The counter only counts drops that get here with an anchor. Every rejection above leaves
        ' through Exit Sub before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)

        End If
        ' No anchor near any side, so the tile goes back to triangle20_2's position. This handler
        ' never disables it on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_5.Top = triangle20_2.Top
            triangle20_5.Left = triangle20_2.Left

        End If
    End Sub


End Class
