' Handles the mouse-up that ends a drag of the triangle24_1 tile on Panel1 and decides whether it
' snaps next to a tile already fixed on the board or goes back to triangle24_2's position. Three
' placement attempts run in priority order: an anchor 30 px to the left, then 30 px to the right,
' then 53 px below, each with a 10 px tolerance. Each attempt sets the shared couleur1 or chiffre
' key, calls couleur_triangle or chiffrage, and then reads the couleur or chiffre* fields. Once
' anchored, the tile is disabled and its other sides are checked for exactly adjacent fixed tiles;
' a colour mismatch or an overlap undoes the move. A successful placement opens a calculseul
' window filled with one to three operations and increments the placement counter.
Imports System.Math
Imports System.Random
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for every button released over triangle24_1. The code treats e.button 2 as the right
    ''' button and 1 as the left button.
    ''' </summary>
    Private Sub triangle24_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_1.MouseUpEvent
        ' Right-click swaps this tile for triangle24_2, and the rest of the handler does not run
        ' afterwards. triangle24_2's Top and Left are the return position used by every rejection
        ' below.
        If e.button = 2 Then 'clic droit
            triangle24_1.Visible = False
            triangle24_2.Visible = True
            ' BringToFront keeps the swapped-in tile drawn above any overlapping control in the
            ' panel.
            triangle24_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the form-wide _mouseDown flag. Any other button keeps the
        ' flag as it was and still falls through to the placement logic below.
        If e.button = 1 Then 'move
            _mouseDown = False
        End If

        'rotation gauche :
        'initialisation des triangles ét des chiffres 
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own numbers that get paired with neighbours' numbers. chiffre1g and
        ' chiffre1d pair with side neighbours and chiffre1b with the tile below, depending on the
        ' attempt. They are reassigned on every release.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 6

        ' First attempt: find a fixed anchor such that triangle24_1 sits 30 px to its right. Names
        ' triangle1_2 through triangle61_6, even suffixes only, are built one by one. Each name is
        ' matched by scanning every control in Panel1, so the work is 183 names times the panel's
        ' control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                ' Name matching is the only link between the built string and a control. A name
                ' with no control in Panel1 simply never matches and is skipped.
                For Each ctrl In Me.Panel1.Controls 'dans tout le container
                    If ctrl.Name = triangle Then 'si le ctrl = tri9_11
                        ' Disabled tiles count as fixed on the board. A candidate must also lie
                        ' above the base: its Top must be less than socle1.Top minus
                        ' triangle1_1.Height. For example, with socle1.Top at 500 and a height of
                        ' 50, only tops under 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'verifie si  le triangle = tri9_11 est fixe
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 yields the key "coul12_4d". couleur_triangle takes no
                            ' arguments; after it returns, the code reads the shared couleur
                            ' field.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                            If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left + 30) <= 10 And triangle24_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only colour codes 2 and 4 accept the tile. Any
                                ' other code rejects the drop at once, returning the tile without
                                ' changing Enabled, which is still True at this point unless an
                                ' earlier candidate already snapped it.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre is set to the same key as couleur1 before chiffrage
                                    ' runs. The anchor's chiffred is then copied into chiffre2d,
                                    ' the first operand of row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping makes the coordinates exact, which the later side
                                    ' and bottom searches need because they compare with = instead
                                    ' of a tolerance. The scan does not stop here, so any later
                                    ' candidate is tested against the snapped position.
                                    triangle24_1.Top = ctrl.Top
                                    triangle24_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle24_1 itself as fixed. From here on,
                                    ' every rejection must set Enabled back to True.
                                    triangle24_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor found, look for a fixed tile exactly 30 px further right at the same Top.
        ' Its "g" key must give couleur 3 or 4. Unlike the anchor search, this search does not
        ' test the socle1 height limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                    For Each ctrl2 In Me.Panel1.Controls 'dans tout le container
                        If ctrl2.Name = triangle2 Then 'si le ctrl = tri9_11
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                If triangle24_1.Left + 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's chiffreg becomes chiffre3g, which row
                                        ' two pairs with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch after snapping also restores Enabled = True,
                                        ' undoing the anchor step's Enabled = False before leaving
                                        ' the handler.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Bottom neighbour: a fixed tile exactly 53 px lower at the same Left, keyed with "h" and
        ' accepted for couleur 1 or 4. Its number becomes chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                    For Each ctrl3 In Me.Panel1.Controls 'dans tout le container
                        If ctrl3.Name = triangle3 Then 'si le ctrl = tri9_11
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: a fixed tile with an odd suffix (triangle1_1 to triangle61_5) at exactly
        ' the same Top and Left cancels the move. triangle24_1 is excluded by name because the
        ' anchor step disabled it and it always matches its own position. This guard runs whether
        ' or not an anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                For Each ctrl4 In Me.Panel1.Controls 'dans tout le container
                    If ctrl4.Name = triangle4 Then 'si le ctrl = tri9_11
                        If ctrl4.Enabled = False Then
                            If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And (Not ctrl4.Name = "triangle24_1") Then 'si un triangle est collé au triangel24_1 enable= false ctrl= triangle24 et triangle6
                                ' Enabled is restored before the position is reset, so a rejected
                                ' tile can be dragged again.
                                triangle24_1.Enabled = True
                                triangle24_1.Top = triangle24_2.Top
                                triangle24_1.Left = triangle24_2.Left
                                triangle24_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a successful first attempt opens a window, and every such release creates and shows
        ' a new calculseul instance. Its text boxes are filled after Show, while it is already on
        ' screen.
        If trg1 = 1 Then
            Dim fenetre As New calculseul
            fenetre.Show()

            ' operation selects the exercise. 1 adds in a fixed order; 2 and 4 put the larger
            ' number first so subtraction and division read from larger to smaller; 3 multiplies
            ' in a random order. Example: chiffre2d 3 and chiffre1g 4 with operation 2 show 4 - 3.
            ' Any other value leaves row one as the window created it.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = ("+")
            ElseIf operation = 2 Then
                ' On a tie the Else branch puts chiffre1g first, which shows the same numbers
                ' either way.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ("-")
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) is 1 or 2: 1 keeps the anchor's number first and 2 swaps the
                ' operands.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ("x")
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = (":")
            End If
            ' Row two pairs the right-hand neighbour's chiffre3g with chiffre1d and follows the
            ' same ordering rules for each operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = (":")
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, again with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = (":")
                End If
            End If
            ' A row without a neighbour shows "/" in both operand boxes and its result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = ("/")
                fenetre.chiffre4.Text = ("/")
                fenetre.resultat2.Text = ("/")
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = ("/")
                fenetre.chiffre6.Text = ("/")
                fenetre.resultat3.Text = ("/")
                fenetre.resultat3.Enabled = False
            End If
            ' With only the anchor pair present, the total box is also marked "/" and disabled.
            ' With at least one extra row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = ("/")
                fenetre.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x"; for example, nombrechiffre 3 gives "3 x". Labels for rows without a
            ' neighbour keep the window's own text.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '////////////////////////////DEUXIEME Partie sens des aiguilles d'une montre/////////////////////
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                    For Each ctrl In Me.Panel1.Controls 'dans tout le container
                        If ctrl.Name = triangle Then 'si le ctrl = tri9_11
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'verifie si  le triangle = tri9_11 est fixe
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left - 30) <= 10 And triangle24_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's chiffreg is stored as chiffre2g, which
                                        ' becomes row one of the second window.
                                        chiffre2g = chiffreg
                                        triangle24_1.Top = ctrl.Top
                                        triangle24_1.Left = ctrl.Left - 30
                                        ' As in the first attempt, the tile is fixed at the
                                        ' snapped spot, so later rejections must re-enable it.
                                        triangle24_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Extra side neighbour exactly 30 px further left, keyed "d" and accepted for couleur
            ' 2 or 4. Its chiffred becomes chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                        For Each ctrl2 In Me.Panel1.Controls 'dans tout le container
                            If ctrl2.Name = triangle2 Then 'si le ctrl = tri9_11
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same bottom-neighbour rule as the first attempt: 53 px lower, "h" key, couleur 1 or
            ' 4, result in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                        For Each ctrl3 In Me.Panel1.Controls 'dans tout le container
                            If ctrl3.Name = triangle3 Then 'si le ctrl = tri9_11
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                    If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard as before. It runs whenever the second attempt is tried, whether or
            ' not an anchor was found.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                    For Each ctrl4 In Me.Panel1.Controls 'dans tout le container
                        If ctrl4.Name = triangle4 Then 'si le ctrl = tri9_11
                            If ctrl4.Enabled = False Then
                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And (Not ctrl4.Name = "triangle24_1") Then 'si un triangle est collé au triangel24_1 enable= false ctrl= triangle24 et triangle6
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second window: row one pairs chiffre2g with chiffre1d, row two chiffre3d with
            ' chiffre1g, and row three chiffre4h with chiffre1b. The addition, ordered
            ' subtraction, random-order multiplication and ordered division rules are the same as
            ' in the first window.
            If trg2 = 1 Then
                Dim fenetre2 As New calculseul
                fenetre2.Show()
                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random operand order, so the rows of
                    ' one window can differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = (":")
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = (":")
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4h
                        fenetre2.chiffre6.Text = chiffre1b
                        fenetre2.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = (":")
                    End If
                End If
                ' Placeholder rows and the total box follow the first window's rules, driven here
                ' by trd2 and trh2.
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = ("/")
                    fenetre2.chiffre4.Text = ("/")
                    fenetre2.resultat2.Text = ("/")
                    fenetre2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = ("/")
                    fenetre2.chiffre6.Text = ("/")
                    fenetre2.resultat3.Text = ("/")
                    fenetre2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = ("/")
                    fenetre2.total.Enabled = False
                End If

                ' Multiple labels are applied only to the rows that were filled, as in the first
                ' window.
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '//////////////////////////////////troisieme partie sens des aiguille d'une montrecontraire a l'autre mais meme systeme(attribuer a une lettre "g" dans la variable couleur1 un nombre 2 pour le sens horaire et 4 pour le sens trigo)
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                    For Each ctrl In Me.Panel1.Controls 'dans tout le container
                        If ctrl.Name = triangle Then 'si le ctrl = tri9_11
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'verifie si  le triangle = tri9_11 est fixe
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                If triangle24_1.Top - ctrl.Top + 53 <= 10 And triangle24_1.Top - ctrl.Top + 53 >= -10 And triangle24_1.Left - ctrl.Left <= 10 And triangle24_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's chiffreh is stored as chiffre2h, which row
                                        ' one of the third window pairs with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle24_1.Top = ctrl.Top - 53
                                        triangle24_1.Left = ctrl.Left
                                        triangle24_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours for this attempt: a fixed tile exactly 30 px to the left, keyed "d"
            ' with couleur 2 or 4, fills chiffre3d. The next block tests 30 px to the right, keyed
            ' "g". Both checks set the same trd3 flag.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                        For Each ctrl2 In Me.Panel1.Controls 'dans tout le container
                            If ctrl2.Name = triangle2 Then 'si le ctrl = tri9_11
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand check: it accepts couleur 3 or 4, writes chiffre3g and sets trd3. A
            ' mismatch restores and re-enables the tile like the other rejections.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                        For Each ctrl3 In Me.Panel1.Controls 'dans tout le container
                            If ctrl3.Name = triangle3 Then 'si le ctrl = tri9_11
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    'positionne triangle24_1.Top = triangle24_2.Top et le triangle24_2.left = triangle26.left+30 pas de mouvement triangle à gauche 
                                    If triangle24_1.Left + 30 = ctrl3.Left And triangle24_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, run whenever the third attempt is tried.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i 'si  le triangle = triangle24_1 et triangle24_2 = tri9_11
                    For Each ctrl4 In Me.Panel1.Controls 'dans tout le container
                        If ctrl4.Name = triangle4 Then 'si le ctrl = tri9_11
                            If ctrl4.Enabled = False Then
                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And (Not ctrl4.Name = "triangle24_1") Then 'si un triangle est collé au triangel24_1 enable= false ctrl= triangle24 et triangle6
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Third window: row one pairs chiffre2h with chiffre1b, and when trd3 is 1, row two
            ' pairs chiffre3d with chiffre1g. Both rows use the same ordering rules for each
            ' operation.
            If trg3 = 1 Then
                Dim fenetre3 As New calculseul
                fenetre3.Show()

                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2h
                    fenetre3.chiffre2.Text = chiffre1b
                    fenetre3.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre3.chiffre1.Text = chiffre2h
                        fenetre3.chiffre2.Text = chiffre1b
                    Else
                        fenetre3.chiffre1.Text = chiffre1b
                        fenetre3.chiffre2.Text = chiffre2h
                    End If
                    fenetre3.signe1.Text = (":")
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = (":")
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4h
                        fenetre3.chiffre6.Text = chiffre1b
                        fenetre3.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre3.chiffre5.Text = chiffre4h
                            fenetre3.chiffre6.Text = chiffre1b
                        Else
                            fenetre3.chiffre5.Text = chiffre1b
                            fenetre3.chiffre6.Text = chiffre4h
                        End If
                        fenetre3.signe3.Text = (":")
                    End If
                End If
                ' Unfilled rows get "/" and a disabled result box; the total box is disabled only
                ' when both extra rows are missing.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = ("/")
                    fenetre3.chiffre4.Text = ("/")
                    fenetre3.resultat2.Text = ("/")
                    fenetre3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = ("/")
                    fenetre3.chiffre6.Text = ("/")
                    fenetre3.resultat3.Text = ("/")
                    fenetre3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = ("/")
                    fenetre3.total.Enabled = False
                End If
                ' Multiple labels follow the same per-row rule as in the other two windows.
                If chiffremultiple = 1 Then
                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle counts successful placements. Each attempt runs only after the earlier
        ' ones failed, so at most one of trg1, trg2 and trg3 is 1 and a release adds at most one.
        ' The count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        'si aucun triangle n'a été accroché, le triangle revient à sa position initiale
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Drops rejected for colour or overlap have already returned through Exit Sub. This
            ' reset covers the case where no candidate was within tolerance in any attempt.
            triangle24_1.Top = triangle24_2.Top
            triangle24_1.Left = triangle24_2.Left
        End If
    End Sub
End Class
