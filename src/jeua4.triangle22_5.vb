' Handles the mouse release on the draggable tile triangle22_5 inside Panel1. A release with
' button 2 swaps it for triangle22_6; any other release tries to snap it beside a disabled tile
' already on the board. Three placements are tried in a fixed order, each within a 10-pixel
' window: to the right of a tile, then to the left of one, then above one. Each later placement
' runs only if the earlier ones found nothing. Once snapped, the tile looks for exactly aligned
' neighbours on its other sides, collects their values through chiffrage(), and is sent back to
' triangle22_2's spot if couleur_triangle() leaves an unaccepted couleur or another odd-numbered
' disabled tile sits on the same spot. A successful placement opens a new calculseul form with one
' number pair per matched side, arranged by the shared operation value, and raises
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub below ends the release without opening calculseul or touching
    ''' compteurtriangle, so only a pass that gets through one whole placement path reaches those
    ''' final steps.
    ''' </summary>
    Private Sub triangle22_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_5.MouseUpEvent

        ' Button 2 hides this tile and brings triangle22_6 to the front. The placement checks below
        ' do not run.
        If e.button = 2 Then

            ' Hiding this tile and raising triangle22_6 to the top of the z-order makes the
            ' replacement the visible control at this place. No Top or Left is copied, so
            ' triangle22_6 shows wherever it already sits.
            triangle22_5.Visible = False
            triangle22_6.Visible = True
            triangle22_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any button other than 1 or 2 falls through to the
        ' placement checks with the flag unchanged.
        If e.button = 1 Then _mouseDown = False

        '********************************************************************************
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' The trg, trd and trh flags are not declared in this handler, so they would still hold
        ' values from an earlier release. All nine are cleared here before any path tests them.
        ' trgN marks a snap in path N; trdN and trhN mark a matched side or lower neighbour for
        ' that path.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These three fixed numbers are written on every release, before any use below. Each is
        ' later paired with the value of the neighbour touching the matching side; for example, a
        ' left neighbour's d value is paired with chiffre1g = 2.
        chiffre1g = 2 : chiffre1d = 6 : chiffre1b = 5
        '******************************************************************************


        For a = 1 To 61 Step 1 'on teste si on a lacher un triangle sur la ligne th\uffffffffffffffc9orique
            ' b takes 2, 4 and 6, so the names built run from triangle1_2 to triangle61_6, 183 in
            ' all. Odd suffixes, triangle22_5 among them, are never anchors in this search.
            For b = 2 To 6 Step 2
                ' The name is rebuilt as a string and matched by scanning every control in Panel1,
                ' so a release costs up to 183 full passes over the panel. A name with no matching
                ' control simply finds nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles whose Top is more than triangle1_1's height above
                        ' socle1's Top can serve as anchors. The later exact-neighbour searches
                        ' drop this height test and only require Enabled = False.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle3_4 gives couleur1 = "coul3_4d". The final letter chooses
                            ' which side of the anchor is asked about, here d.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle() runs with couleur1 set, and couleur is read right
                            ' after. It runs for every disabled candidate, even one out of range,
                            ' so couleur is overwritten each time.
                            couleur_triangle()

                            ' Both offsets must lie within 10 pixels either way of the anchor's
                            ' spot shifted 30 pixels right. Example: an anchor at Top 105, Left
                            ' 210 and a release at Top 112, Left 245 give 7 and 245 - 240 = 5, so
                            ' the tile snaps to Top 105, Left 240.
                            If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And triangle22_5.Left - (ctrl.Left + 30) <= 10 And triangle22_5.Left - (ctrl.Left + 30) >= -10 Then '------------

                                ' Only couleur 3 or 4 lets the tile sit on this side of the
                                ' anchor. Any other value ends the handler with the tile sent
                                ' back.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage() runs with chiffre set to the same key, and
                                    ' chiffred is copied into chiffre2d. That value forms row one
                                    ' of calculseul together with chiffre1g.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" : chiffrage() : chiffre2d = chiffred ' on utilise le chiffrage pour \ufffffffc\uffffff81crire celui \uffffffffffffff\uffffff89tant pose\uffffffffffffffc9

                                    ' The tile is moved to the exact grid spot, which is what lets
                                    ' the neighbour searches below use strict equality instead of
                                    ' a window.
                                    triangle22_5.Top = ctrl.Top
                                    triangle22_5.Left = ctrl.Left + 30
                                    triangle22_5.Enabled = False 'on ajoute cet ordre car sinon le triangle recul de 30 pixels
                                    ' trg1 = 1 selects path one: its neighbour searches run next,
                                    ' and the path-two and path-three searches further down are
                                    ' skipped.
                                    trg1 = 1

                                Else
                                    ' triangle22_2's position is the return spot. The flags stay
                                    ' at 0 and Exit Sub skips everything after, so no form opens
                                    ' and the counter is untouched.
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    Exit Sub ' on sort de la proc\uffffffffffffffc9dure



                                End If

                            End If
                        End If

                    End If

                Next
            Next
        Next


        '***********************************************************************************************
        'on v\uffffffffffffffc9rifie si le triangle7 \uffffffffffffff\uffffff89tait bien sur la ligne du chiffre\uffffffffffffffc9 au dessus  
        'Le triangle repos\uffffffffffffffc9 \uffffffffffffff\uffffff8fs l\uffffffffffffffc9chec                              
        '*************************************************************************************************
        If trg1 = 1 Then

            ' Looks for a tile sitting exactly 30 pixels to the right of the snapped tile on the
            ' same row. Only even names are built, so triangle22_5 never matches itself here.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g letter asks about the neighbour's side that faces this
                                ' tile.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Strict equality works only because the snap aligned the tile
                                ' exactly. A neighbour off by even one pixel is skipped, not
                                ' rejected.
                                If triangle22_5.Left + 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then

                                    ' couleur 1 or 4 accepts the right neighbour; any other value
                                    ' undoes the whole placement.
                                    If couleur = 1 Or couleur = 4 Then

                                        ' chiffre3g becomes the first number of calculseul's
                                        ' second row, paired with chiffre1d.
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" : chiffrage() : chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Besides moving the tile home, Enabled is set back to
                                        ' True to undo the snap's Enabled = False. trg1 is left at
                                        ' 1, but Exit Sub skips every step that reads it.
                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        triangle22_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        '***********************************************************************************************
        'on v\uffffffffffffffc9rifie si le triangle8 \uffffffffffffff\uffffff89tait bien sur la ligne du chiffre\uffffffffffffffc9 au dessous 														
        '*************************************************************************************************															
        If trg1 = 1 Then
            ' The same pattern for the row below: a disabled tile exactly 53 pixels lower at the
            ' same Left, asked about its h side.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls 'on parcout tous les controls dans Panel1
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                ' Example: a tile snapped at Top 105, Left 240 matches only a
                                ' disabled tile at Top 158, Left 240.
                                If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then

                                    ' couleur 2 or 4 accepts. The copied chiffre4h is later paired
                                    ' with chiffre1b in row three.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h" : chiffrage() : chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' The undo matches the right-neighbour case: back to
                                        ' triangle22_2's spot, re-enabled, and the handler ends
                                        ' before calculseul or the counter.
                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        triangle22_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If
        '*****************************************************************************************************
        'on v\uffffffffffffffc9rfie si on a pos\uffffffffffffffc9 un triangle3 sur un avec soustraction
        '*****************************************************************************************************												
        For h = 1 To 61 Step 1
            ' i takes 1, 3 and 5, so only odd names are checked, the same family as triangle22_5.
            ' This check sits outside the If trg1 block, so with no snap it still compares the
            ' released position.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        ' The name exclusion below is needed because, after a snap, triangle22_5
                        ' is itself disabled and would always match its own spot.
                        If ctrl4.Enabled = False Then
                            'on v\uffffffffffffffc9rifie qu'un triangle soustrait est d\uffffffffffffffc9j\uffffffffffffffc9 pos\uffffffffffffffc9 exactement au m\uffffffffffffffc9me
                            ' endroit et cela juste pour \ufffffffc\uffffff81tre s\uffffff9drs'--------------------------------------- - \uffffffffffffff\uffffff89taux alert\uffffffffffffffc9s	 

                            If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                ' Another odd tile already on exactly this spot would overlap this
                                ' one, so the drop is undone. chiffre values gathered above stay
                                ' in their fields, but the handler ends before any use.
                                triangle22_5.Enabled = True
                                triangle22_5.Top = triangle22_2.Top
                                triangle22_5.Left = triangle22_2.Left
                                triangle22_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        '**************************************************************************************************
        'Apr\uffffffffffffffc9s avoir v\uffffffffffffffc9rifier si tous les triangles sont mal plac\uffffffffffffffc9s on ouvre la feuille 												
        '                                                                                      "CALCULSEUL"												
        'qui va nous proposer les solutions correctes												
        '*************************************************************************************************															
        If trg1 = 1 Then
            ' A new calculseul form is built on each successful placement. Show is modeless, so
            ' the code keeps running and fills the labels of the form already on screen.
            Dim coul As New calculseul

            coul.Show()
            ' In a one-line If, every colon-separated statement after Then belongs to the
            ' condition, so both numbers and the + sign are set only for operation 1. Row one
            ' always pairs the anchor's chiffre2d with chiffre1g.
            If operation = 1 Then coul.chiffre1.Text = chiffre2d : coul.chiffre2.Text = chiffre1g : coul.signe1.Text = "+"
            If operation = 2 Then
                ' For operation 2 the larger value goes first, so 3 and 2 show as 3 - 2 and never
                ' as a negative difference. Equal values take the Else branch, with the same
                ' result.
                If chiffre2d > chiffre1g Then
                    coul.chiffre1.Text = chiffre2d
                    coul.chiffre2.Text = chiffre1g
                Else
                    coul.chiffre1.Text = chiffre1g
                    coul.chiffre2.Text = chiffre2d
                End If

                coul.signe1.Text = "-"
            End If
            If operation = 3 Then
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. This
                ' picks the order of the two factors at random.
                Randomize() : mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    coul.chiffre1.Text = chiffre2d
                    coul.chiffre2.Text = chiffre1g
                Else
                    coul.chiffre1.Text = chiffre1g
                    coul.chiffre2.Text = chiffre2d
                End If

                coul.signe1.Text = "x"
            End If

            ' Division orders the pair like subtraction, larger first. For example, 6 and 2 show
            ' as 6 : 2.
            If operation = 4 Then
                If chiffre2d > chiffre1g Then
                    coul.chiffre1.Text = chiffre2d
                    coul.chiffre2.Text = chiffre1g
                Else
                    coul.chiffre1.Text = chiffre1g
                    coul.chiffre2.Text = chiffre2d
                End If

                coul.signe1.Text = ":"
            End If

            ' Row two is filled only when a right neighbour matched. It pairs that neighbour's
            ' chiffre3g with chiffre1d under the same operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then coul.chiffre3.Text = chiffre3g : coul.chiffre4.Text = chiffre1d : coul.signe2.Text = "+"

                If operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        coul.chiffre3.Text = chiffre3g
                        coul.chiffre4.Text = chiffre1d
                    Else
                        coul.chiffre3.Text = chiffre1d
                        coul.chiffre4.Text = chiffre3g
                    End If

                    coul.signe2.Text = "-"

                End If

                If operation = 3 Then

                    ' Each row draws its own random order, so the factors of different rows are
                    ' not swapped together.
                    Randomize() : mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        coul.chiffre3.Text = chiffre3g
                        coul.chiffre4.Text = chiffre1d
                    Else
                        coul.chiffre3.Text = chiffre1d
                        coul.chiffre4.Text = chiffre3g
                    End If

                    coul.signe2.Text = "x"

                End If

                If operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        coul.chiffre3.Text = chiffre3g
                        coul.chiffre4.Text = chiffre1d
                    Else
                        coul.chiffre3.Text = chiffre1d
                        coul.chiffre4.Text = chiffre3g
                    End If

                    coul.signe2.Text = ":"

                End If
            End If

            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, again only when that
            ' neighbour matched.
            If trh1 = 1 Then
                If operation = 1 Then coul.chiffre5.Text = chiffre4h : coul.chiffre6.Text = chiffre1b : coul.signe3.Text = "+"

                If operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        coul.chiffre5.Text = chiffre4h
                        coul.chiffre6.Text = chiffre1b
                    Else
                        coul.chiffre5.Text = chiffre1b
                        coul.chiffre6.Text = chiffre4h
                    End If

                    coul.signe3.Text = "-"

                End If

                If operation = 3 Then

                    Randomize() : mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        coul.chiffre5.Text = chiffre4h
                        coul.chiffre6.Text = chiffre1b
                    Else
                        coul.chiffre5.Text = chiffre1b
                        coul.chiffre6.Text = chiffre4h
                    End If

                    coul.signe3.Text = "x"

                End If

                If operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        coul.chiffre5.Text = chiffre4h
                        coul.chiffre6.Text = chiffre1b
                    Else
                        coul.chiffre5.Text = chiffre1b
                        coul.chiffre6.Text = chiffre4h
                    End If

                    coul.signe3.Text = ":"

                End If
            End If
            '***************************************************************************************** 												
            'cas ou il n\uffffffffffffffc9y a pas d'erreur du tout																																																																																																																																																																																																										
            '*****************************************************************************************																	
            If trd1 = 0 Then coul.chiffre3.Text = "/" : coul.chiffre4.Text = "/" : coul.resultat2.Text = "/" : coul.resultat2.Enabled = False
            ' When no lower neighbour matched, row three shows "/" in its numbers and result and
            ' its result box is disabled, as row two is just before when trd1 is 0.
            If trh1 = 0 Then coul.chiffre5.Text = "/" : coul.chiffre6.Text = "/" : coul.resultat3.Text = "/" : coul.resultat3.Enabled = False
            ' With neither extra row present, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then coul.total.Text = "/" : coul.total.Enabled = False
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its two m labels. Rows marked "/" keep their m labels as they were.
            If chiffremultiple = 1 Then coul.m1.Text = nombrechiffre & " x" : coul.m2.Text = nombrechiffre & " x"
            If chiffremultiple = 1 Then
                If trd1 = 1 Then coul.m3.Text = nombrechiffre & " x" : coul.m4.Text = nombrechiffre & " x"
            End If
            If chiffremultiple = 1 Then
                If trh1 = 1 Then coul.m5.Text = nombrechiffre & " x" : coul.m6.Text = nombrechiffre & " x"
            End If


        End If
        '**********************************************************************															
        'on v\uffffffffffffffc9rifie si les triangles sont bien plac\uffffffffffffffc9s sur les lignes du triangle soustrait  													
        'triangle22_2 a gauche et triangle22_3 a droite													
        '***********************************************************************															

        If trg1 = 0 Then
            ' Path two runs only when no anchor was found to the left. The tile is now looked for
            ' about 30 pixels to the left of an anchor, and that anchor's g side is asked about.
            For a = 1 To 61 Step 1 'on teste si on a lacher un triangle sur la ligne th\uffffffffffffffc9orique
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' Example: an anchor at Top 105, Left 270 and a release at Top
                                ' 100, Left 244 give -5 and 244 - 240 = 4, so the tile snaps to
                                ' Top 105, Left 240.
                                If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And triangle22_5.Left - (ctrl.Left - 30) <= 10 And triangle22_5.Left - (ctrl.Left - 30) >= -10 Then '------------

                                    ' couleur 1 or 4 accepts, the same values as the
                                    ' right-neighbour check in path one.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's g value and becomes row one
                                        ' of coul2, paired with chiffre1d.
                                        chiffre2g = chiffreg ' on utilise le chiffrage pour \ufffffffc\uffffff81crire celui \uffffffffffffff\uffffff89tant pose\uffffffffffffffc9
                                        triangle22_5.Top = ctrl.Top
                                        triangle22_5.Left = ctrl.Left - 30
                                        triangle22_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1 ' on le met pour diff\uffffffffffffffc9rencier l'\uffffffffffffff\uffffff89criture des triangles soustraits de droite et de gauche
                                    Else

                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        Exit Sub ' on sort de la proc\uffffffffffffffc9dure

                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next

            '***********************************************************************************************
            'on v\uffffffffffffffc9rifie si le triangle7 \uffffffffffffff\uffffff89tait bien sur la ligne du chiffre\uffffffffffffffc9 au dessus  
            'Le triangle repos\uffffffffffffffc9 \uffffffffffffff\uffffff8fs l\uffffffffffffffc9chec                              
            '*************************************************************************************************
            If trg2 = 1 Then

                ' This mirrors path one's neighbour search: a disabled tile exactly 30 pixels to
                ' the left, asked about its d side, needing couleur 3 or 4.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            ' chiffre3d is paired with chiffre1g in row two of
                                            ' coul2.
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" : chiffrage() : chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            '***********************************************************************************************
            'on v\uffffffffffffffc9rifie si le triangle8 \uffffffffffffff\uffffff89tait bien sur la ligne du chiffre\uffffffffffffffc9 au dessous 														
            '*************************************************************************************************															
            If trg2 = 1 Then
                ' The lower-neighbour search for path two uses the same 53-pixel rule and h side
                ' as path one, and writes the same chiffre4h field.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls 'on parcout tous les controls dans Panel1
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h" : chiffrage() : chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            '*****************************************************************************************************
            'on v\uffffffffffffffc9rfie si on a pos\uffffffffffffffc9 un triangle soustrait sur un autre sans calcul \uffffffffffffff\uffffff89metant une erreur															
            '*****************************************************************************************************												

            For h = 1 To 61 Step 1
                ' The overlap check is repeated inside this path, so it also runs after a path-two
                ' snap.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'on v\uffffffffffffffc9rifie qu'un triangle soustrait est d\uffffffffffffffc9j\uffffffffffffffc9 pos\uffffffffffffffc9 exactement au m\uffffffffffffffc9me
                                ' endroit et cela juste pour \ufffffffc\uffffff81tre s\uffffff9drs'--------------------------------------- - \uffffffffffffff\uffffff89taux alert\uffffffffffffffc9s	 

                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            '**************************************************************************************************
            'Apr\uffffffffffffffc9s avoir v\uffffffffffffffc9rifier si tous les triangles sont mal plac\uffffffffffffffc9s on ouvre la feuille 												
            '"CALCULSEUL"												
            'qui va nous proposer les solutions correctes																																
            '**************************************************************************************************
            If trg2 = 1 Then
                ' coul2 is a separate new form. Its rows follow the same operation rules as coul,
                ' with left and right roles swapped.
                Dim coul2 As New calculseul

                coul2.Show()
                If operation = 1 Then coul2.chiffre1.Text = chiffre2g : coul2.chiffre2.Text = chiffre1d : coul2.signe1.Text = "+"
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        coul2.chiffre1.Text = chiffre2g
                        coul2.chiffre2.Text = chiffre1d
                    Else
                        coul2.chiffre1.Text = chiffre1d
                        coul2.chiffre2.Text = chiffre2g
                    End If

                    coul2.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        coul2.chiffre1.Text = chiffre2g
                        coul2.chiffre2.Text = chiffre1d
                    Else
                        coul2.chiffre1.Text = chiffre1d
                        coul2.chiffre2.Text = chiffre2g
                    End If

                    coul2.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        coul2.chiffre1.Text = chiffre2g
                        coul2.chiffre2.Text = chiffre1d
                    Else
                        coul2.chiffre1.Text = chiffre1d
                        coul2.chiffre2.Text = chiffre2g
                    End If

                    coul2.signe1.Text = ":"
                End If

                ' Row two for path two pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then coul2.chiffre3.Text = chiffre3d : coul2.chiffre4.Text = chiffre1g : coul2.signe2.Text = "+"

                    If operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            coul2.chiffre3.Text = chiffre3d
                            coul2.chiffre4.Text = chiffre1g
                        Else
                            coul2.chiffre3.Text = chiffre1g
                            coul2.chiffre4.Text = chiffre3d
                        End If

                        coul2.signe2.Text = "-"

                    End If

                    If operation = 3 Then

                        Randomize() : mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            coul2.chiffre3.Text = chiffre3d
                            coul2.chiffre4.Text = chiffre1g
                        Else
                            coul2.chiffre3.Text = chiffre1g
                            coul2.chiffre4.Text = chiffre3d
                        End If

                        coul2.signe2.Text = "x"

                    End If

                    If operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            coul2.chiffre3.Text = chiffre3d
                            coul2.chiffre4.Text = chiffre1g
                        Else
                            coul2.chiffre3.Text = chiffre1g
                            coul2.chiffre4.Text = chiffre3d
                        End If

                        coul2.signe2.Text = ":"

                    End If
                End If

                ' Row three pairs chiffre4h with chiffre1b, exactly as in path one.
                If trh2 = 1 Then
                    If operation = 1 Then coul2.chiffre5.Text = chiffre4h : coul2.chiffre6.Text = chiffre1b : coul2.signe3.Text = "+"

                    If operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            coul2.chiffre5.Text = chiffre4h
                            coul2.chiffre6.Text = chiffre1b
                        Else
                            coul2.chiffre5.Text = chiffre1b
                            coul2.chiffre6.Text = chiffre4h
                        End If

                        coul2.signe3.Text = "-"

                    End If

                    If operation = 3 Then

                        Randomize() : mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            coul2.chiffre5.Text = chiffre4h
                            coul2.chiffre6.Text = chiffre1b
                        Else
                            coul2.chiffre5.Text = chiffre1b
                            coul2.chiffre6.Text = chiffre4h
                        End If

                        coul2.signe3.Text = "x"

                    End If

                    If operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            coul2.chiffre5.Text = chiffre4h
                            coul2.chiffre6.Text = chiffre1b
                        Else
                            coul2.chiffre5.Text = chiffre1b
                            coul2.chiffre6.Text = chiffre4h
                        End If

                        coul2.signe3.Text = ":"

                    End If
                End If
                '***************************************************************************************** 												
                'cas ou il n\uffffffffffffffc9y a pas d'erreur du tout																																																																	
                '*****************************************************************************************
                If trd2 = 0 Then coul2.chiffre3.Text = "/" : coul2.chiffre4.Text = "/" : coul2.resultat2.Text = "/" : coul2.resultat2.Enabled = False
                ' Rows of coul2 with no matching neighbour are marked "/" and disabled, as for
                ' coul.
                If trh2 = 0 Then coul2.chiffre5.Text = "/" : coul2.chiffre6.Text = "/" : coul2.resultat3.Text = "/" : coul2.resultat3.Enabled = False
                If trd2 = 0 And trh2 = 0 Then coul2.total.Text = "/" : coul2.total.Enabled = False
                If chiffremultiple = 1 Then coul2.m1.Text = nombrechiffre & " x" : coul2.m2.Text = nombrechiffre & " x"
                If chiffremultiple = 1 Then
                    If trd2 = 1 Then coul2.m3.Text = nombrechiffre & " x" : coul2.m4.Text = nombrechiffre & " x"
                End If
                If chiffremultiple = 1 Then
                    If trh2 = 1 Then coul2.m5.Text = nombrechiffre & " x" : coul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '*********************************************************************************************************************** 
        'on v\uffffffffffffffc9rifie si les triangles sont bien plac\uffffffffffffffc9s sur les lignes du triangle soustrait  													
        'triangle22_3 a gauche et triangle22_3 a droite													

        If trg1 = 0 And trg2 = 0 Then
            ' Path three runs only when neither side search snapped. The anchor is now a tile
            ' about 53 pixels below, asked about its h side.
            For a = 1 To 61 Step 1 'on teste si on a lacher un triangle sur la ligne th\uffffffffffffffc9orique
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' Top - ctrl.Top + 53 near zero means this tile's Top is about 53
                                ' above the anchor's. Example: an anchor at Top 158, Left 240 and
                                ' a release at Top 110, Left 236 give 5 and -4, so the tile snaps
                                ' to Top 105, Left 240.
                                If triangle22_5.Top - ctrl.Top + 53 <= 10 And triangle22_5.Top - ctrl.Top + 53 >= -10 And triangle22_5.Left - ctrl.Left <= 10 And triangle22_5.Left - ctrl.Left >= -10 Then '------------

                                    ' couleur 2 or 4 accepts the tile above this anchor; any other
                                    ' value sends it home and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh ' on utilise le chiffrage pour \ufffffffc\uffffff81crire celui \uffffffffffffff\uffffff89tant pose\uffffffffffffffc9
                                        ' chiffre2h, the anchor's h value, becomes row one of
                                        ' coul3, paired with chiffre1b.
                                        triangle22_5.Top = ctrl.Top - 53
                                        triangle22_5.Left = ctrl.Left
                                        triangle22_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        Exit Sub ' on sort de la proc\uffffffffffffffc9dure

                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next

            '***********************************************************************************************
            'on v\uffffffffffffffc9rifie si le triangle7 \uffffffffffffff\uffffff89tait bien sur la ligne du chiffre\uffffffffffffffc9 au dessus  
            'Le triangle repos\uffffffffffffffc9 \uffffffffffffff\uffffff8fs l\uffffffffffffffc9chec       
            '*************************************************************************************************
            If trg3 = 1 Then

                ' With the tile above an anchor, its side neighbours are checked next, first a
                ' disabled tile exactly 30 pixels to the left, asked about its d side, needing
                ' couleur 3 or 4.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" : chiffrage() : chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            '***********************************************************************************************************************
            'on v\uffffffffffffffc9rifie si le triangle8 \uffffffffffffff\uffffff89tait bien sur la ligne du chiffre\uffffffffffffffc9 au dessous 														
            '***********************************************************************************************************************
            If trg3 = 1 Then
                ' Then a disabled tile exactly 30 pixels to the right, asked about its g side,
                ' needing couleur 1 or 4; a match stores chiffre3g and sets trd3.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls 'on parcout tous les controls dans Panel1
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle22_5.Left + 30 = ctrl3.Left And triangle22_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g" : chiffrage() : chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            '*****************************************************************************************************
            'on v\uffffffffffffffc9rfie si on a pos\uffffffffffffffc9 un triangle3 sur un avec soutraction
            '*****************************************************************************************************												
            For h = 1 To 61 Step 1
                ' The same overlap check runs after a path-three snap, with triangle22_5 excluded
                ' by name.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'on v\uffffffffffffffc9rifie qu'un triangle soustrait est d\uffffffffffffffc9j\uffffffffffffffc9 pos\uffffffffffffffc9 exactement au m\uffffffffffffffc9me 
                                ' endroit et cela juste pour \ufffffffc\uffffff81tre s\uffffff9drs'--------------------------------------- - \uffffffffffffff\uffffff89taux alert\uffffffffffffffc9s	 

                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            '**************************************************************************************************
            'Apr\uffffffffffffffc9s avoir v\uffffffffffffffc9rifier si tous les triangles sont mal plac\uffffffffffffffc9s on ouvre la feuille 												
            '"CALCULSEUL"												
            'qui va nous proposer les solutions correctes	     																															
            '**************************************************************************************************
            If trg3 = 1 Then
                ' coul3 row one pairs chiffre2h with chiffre1b. Its later rows read chiffre3d and
                ' chiffre4h under the trd3 and trh3 flags.
                Dim coul3 As New calculseul

                coul3.Show()
                If operation = 1 Then coul3.chiffre1.Text = chiffre2h : coul3.chiffre2.Text = chiffre1b : coul3.signe1.Text = "+"
                If operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        coul3.chiffre1.Text = chiffre2h
                        coul3.chiffre2.Text = chiffre1b
                    Else
                        coul3.chiffre1.Text = chiffre1b
                        coul3.chiffre2.Text = chiffre2h
                    End If

                    coul3.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        coul3.chiffre1.Text = chiffre2h
                        coul3.chiffre2.Text = chiffre1b
                    Else
                        coul3.chiffre1.Text = chiffre1b
                        coul3.chiffre2.Text = chiffre2h
                    End If

                    coul3.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        coul3.chiffre1.Text = chiffre2h
                        coul3.chiffre2.Text = chiffre1b
                    Else
                        coul3.chiffre1.Text = chiffre1b
                        coul3.chiffre2.Text = chiffre2h
                    End If

                    coul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then coul3.chiffre3.Text = chiffre3d : coul3.chiffre4.Text = chiffre1g : coul3.signe2.Text = "+"

                    If operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            coul3.chiffre3.Text = chiffre3d
                            coul3.chiffre4.Text = chiffre1g
                        Else
                            coul3.chiffre3.Text = chiffre1g
                            coul3.chiffre4.Text = chiffre3d
                        End If

                        coul3.signe2.Text = "-"

                    End If

                    If operation = 3 Then

                        Randomize() : mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            coul3.chiffre3.Text = chiffre3d
                            coul3.chiffre4.Text = chiffre1g
                        Else
                            coul3.chiffre3.Text = chiffre1g
                            coul3.chiffre4.Text = chiffre3d
                        End If

                        coul3.signe2.Text = "x"

                    End If

                    If operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            coul3.chiffre3.Text = chiffre3d
                            coul3.chiffre4.Text = chiffre1g
                        Else
                            coul3.chiffre3.Text = chiffre1g
                            coul3.chiffre4.Text = chiffre3d
                        End If

                        coul3.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then coul3.chiffre5.Text = chiffre4h : coul3.chiffre6.Text = chiffre1b : coul3.signe3.Text = "+"

                    If operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            coul3.chiffre5.Text = chiffre4h
                            coul3.chiffre6.Text = chiffre1b
                        Else
                            coul3.chiffre5.Text = chiffre1b
                            coul3.chiffre6.Text = chiffre4h
                        End If

                        coul3.signe3.Text = "-"

                    End If

                    If operation = 3 Then

                        Randomize() : mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            coul3.chiffre5.Text = chiffre4h
                            coul3.chiffre6.Text = chiffre1b
                        Else
                            coul3.chiffre5.Text = chiffre1b
                            coul3.chiffre6.Text = chiffre4h
                        End If

                        coul3.signe3.Text = "x"

                    End If

                    If operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            coul3.chiffre5.Text = chiffre4h
                            coul3.chiffre6.Text = chiffre1b
                        Else
                            coul3.chiffre5.Text = chiffre1b
                            coul3.chiffre6.Text = chiffre4h
                        End If

                        coul3.signe3.Text = ":"

                    End If
                End If
                '***************************************************************************************** 
                'cas ou il n\uffffffffffffffc9y a pas d'erreur du tout																																																																																																	
                '*****************************************************************************************
                If trd3 = 0 Then coul3.chiffre3.Text = "/" : coul3.chiffre4.Text = "/" : coul3.resultat2.Text = "/" : coul3.resultat2.Enabled = False
                ' Rows of coul3 with no matching flag are marked "/" and disabled, and total too
                ' when both extra flags are 0.
                If trh3 = 0 Then coul3.chiffre5.Text = "/" : coul3.chiffre6.Text = "/" : coul3.resultat3.Text = "/" : coul3.resultat3.Enabled = False
                If trd3 = 0 And trh3 = 0 Then coul3.total.Text = "/" : coul3.total.Enabled = False
                If chiffremultiple = 1 Then coul3.m1.Text = nombrechiffre & " x" : coul3.m2.Text = nombrechiffre & " x"
                If chiffremultiple = 1 Then
                    If trd3 = 1 Then coul3.m3.Text = nombrechiffre & " x" : coul3.m4.Text = nombrechiffre & " x"
                End If
                If chiffremultiple = 1 Then
                    If trh3 = 1 Then coul3.m5.Text = nombrechiffre & " x" : coul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' compteurtriangle counts successful placements across releases. It rises only when a path
        ' got through without an Exit Sub, and its value is written into compteur's text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no path snapped, the tile goes back to triangle22_2's spot. Enabled is not touched
        ' here because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle22_5.Top = triangle22_2.Top
            triangle22_5.Left = triangle22_2.Left
        End If
        '***************************************
    End Sub
End Class
