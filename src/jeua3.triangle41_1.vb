' Handles the release of the draggable piece triangle41_1 on Panel1. A right release swaps in the
' piece stacked behind it; any other release tries to dock the piece against a disabled, already
' placed triangle and, on success, opens a calculseul form with arithmetic rows built from the
' numbers on the touching edges. Docking is tried in a fixed order: an anchor about 30 px to the
' left, then 30 px to the right, then 53 px below, and each later phase runs only if the earlier
' ones set no trg flag. After an anchor is found, the other sides are checked for exact
' neighbours, and a wrong edge colour or an occupied spot sends the piece back to triangle41_2's
' position. The helpers couleur_triangle and chiffrage exchange data through shared variables
' (couleur1 to couleur, chiffre to chiffred, chiffreg or chiffreh), so each must be called right
' after its key is set.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release on the ActiveX picture; e.button follows the usual mask, where
    ''' 1 is the left button and 2 the right. Apart from the right-button path, the handler ends
    ''' with triangle41_1 either docked on a triangle or moved back onto triangle41_2's Top and
    ''' Left, which act as its home position.
    ''' </summary>
    Private Sub triangle41_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_1.MouseUpEvent
        ' One result form per docking phase, but at most one is created per release, since phases
        ' 2 and 3 run only when the earlier phases found no anchor.
        Dim calcul1, calcul2, calcul3 As calculseul
        ' Right click swaps to the tile stacked behind. The matching logic below does not run after
        ' a right release.
        If e.button = 2 Then ' si on appuie sur le clic droit de la souris c'est pour activer le triangle juste derrière celui que l'on a bougé

            ' Only visibility and z-order change here; neither piece's Top or Left is touched.
            triangle41_1.Visible = False
            triangle41_2.Visible = True
            triangle41_2.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            ' The drag flag is cleared only on a left release; with any other non-right button the
            ' flag stays as it was while the docking checks still run.
            _mouseDown = False
        End If
        ' These nine flags record what matched on this release: trg1, trg2 and trg3 mark that
        ' phase 1, 2 or 3 found an anchor, trd* a side neighbour and trh* a neighbour below. They
        ' must start at 0 because the result forms and the final counter read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for the moved piece's own edges. chiffre1g is paired with a triangle
        ' touching its left side, chiffre1d with one on its right, and chiffre1b with one below.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1b = 1


        ' Phase 1 looks for an anchor on the left. It builds every name triangle{a}_{b} for a from
        ' 1 to 61 and b in 2, 4, 6, which makes 183 names, and walks all of Panel1's controls for
        ' each one. Only even suffixes are searched, so triangle41_1 itself can never be picked as
        ' an anchor here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' A name that no control on the panel carries simply matches nothing, so gaps in
                ' the numbering are harmless.
                For Each ctrl In Panel1.Controls 'on cherche la couleur du triangle du haut 'triangle*_2'
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count, because this handler disables a piece
                        ' once it docks. The Top test skips any triangle whose top is not above
                        ' the line one triangle1_1 height over socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on test uniquement si le triangle de 45° est invisible(ctrl.enabled=False) et ne monter pas au dessus du socle
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' triangle12_4 the key becomes coul12_4d. The final letter selects
                            ' which edge's colour is looked up; d is used here because this
                            ' triangle would sit on the moved piece's left.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d") 'on récupère la couleur du bord bas du triangle
                            ' couleur is tested right after this call, and the call runs for every
                            ' disabled candidate before the position test, so the value checked
                            ' below always belongs to the current candidate.
                            couleur_triangle() 'on va voir quel est le triangle situé dessous,et d’où sa couleur
                            ' Snap window of plus or minus 10 px on each axis around the point 30
                            ' px right of the candidate. Example: a candidate at Top 195, Left 95
                            ' and the piece at Top 200, Left 130 give differences of 5 and 130 -
                            ' 125 = 5, both inside, so the piece docks at Top 195, Left 125.
                            If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left + 30) <= 10 And triangle41_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur outside 1 to 4 rejects the drop outright. The piece
                                ' is sent home and the handler ends, so no later candidate or
                                ' phase is tried.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'on exclut les couleurs droit et brun
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d") 'on récupère le chiffre et sa couleur (adapter le bord (d,g,b,h)
                                    ' With a d key the code then takes chiffred as this edge's
                                    ' number; it is kept in chiffre2d for row 1 of the result
                                    ' form.
                                    chiffrage()
                                    chiffre2d = chiffred 'on valo chiffre 1

                                    ' The position is set exactly rather than left anywhere inside
                                    ' the window, because every neighbour and occupancy test that
                                    ' follows compares coordinates with exact equality.
                                    triangle41_1.Top = ctrl.Top 'on fait déplacer le triangle45° sur le triangle
                                    triangle41_1.Left = ctrl.Left + 30 'on fait déplacer le triangle45° sur le triangle
                                    ' Disabling gives the piece the same state the scans require
                                    ' of placed triangles. The loops do not stop here, so a later
                                    ' candidate within 10 px of the new spot can re-snap the piece
                                    ' and overwrite chiffre2d.
                                    triangle41_1.Enabled = False 'si le triangle de 45° arrive sur un triangle alors il disparait
                                    trg1 = 1

                                Else
                                    ' Rejection puts the piece back on triangle41_2's spot and
                                    ' leaves before any result form is made.
                                    triangle41_1.Top = triangle41_2.Top 'on fait déplacer le triangle45° sur le triangle
                                    triangle41_1.Left = triangle41_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then ' si les positions( droite du triangle interieur) sont les mêmes que le triangle45° alors on commence cette boucle 
            For c = 1 To 61 'on cherche si le triangle de 45° arrive à côté d'un triangle AG(couleur droit)
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' This is an exact match only. After the snap, a right neighbour
                                ' lies at Left + 30 on the same Top; for example, a piece at Left
                                ' 125 expects the neighbour at Left 155.
                                If triangle41_1.Left + 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                    ' A neighbour whose g colour is not 2 or 4 cancels the whole
                                    ' drop, including the anchor already found. Enabled is
                                    ' restored because the snap had cleared it.
                                    If couleur = 2 Or couleur = 4 Then 'on exclut la couleur droit et haut
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g") 'on récupère le chiffre et sa couleur
                                        chiffrage()
                                        ' The number on the neighbour's g edge, later paired with
                                        ' chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        If trg1 = 1 Then  'on cherche si le triangle de 45° arrive à côté d'un triangle AB ( couleur droit)
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                ' A triangle directly below sits 53 px lower at the same Left; for
                                ' a docked piece at Top 195 that is Top 248.
                                If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then

                                    ' On an h edge only couleur 1 or 4 is accepted; anything else
                                    ' undoes the drop and re-enables the piece.
                                    If couleur = 1 Or couleur = 4 Then  'on exclut la couleur gauche et brun
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        ' Kept for row 3, where it is paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next

                Next
            Next
        End If
        ' Occupancy check, run whether or not an anchor was found. Any disabled triangle with an
        ' odd suffix (1, 3 or 5) already sitting on exactly this Top and Left means the spot is
        ' taken, so the drop is undone. The name test stops the docked, disabled triangle41_1 from
        ' matching itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls 'on cherche si le triangle de 45° arrive sur un triangle creux
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                triangle41_1.Enabled = True
                                triangle41_1.Top = triangle41_2.Top
                                triangle41_1.Left = triangle41_2.Left
                                triangle41_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' The first result form is built only when phase 1 docked the piece; row 1 pairs the left
        ' triangle's d number with chiffre1g.
        If trg1 = 1 Then

            ' Show is modeless, so the fields below are filled after the form is already on
            ' screen, and the handler returns without waiting for an answer.
            calcul1 = New calculseul
            calcul1.Show()

            ' operation selects the sign for every row: 1 gives +, 2 gives -, 3 gives x and 4
            ' gives :. Any other value leaves chiffre1, chiffre2 and signe1 as the form created
            ' them.
            If operation = 1 Then

                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"


            ElseIf operation = 2 Then 'soustraction
                ' For subtraction the larger number goes first; with chiffre2d = 3 and chiffre1g =
                ' 1 the row reads 3 - 1. Equal values take the Else branch, which shows the same
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "-"


            ElseIf operation = 3 Then  '*
                ' Randomize reseeds the generator. Int(2 * Rnd() + 1) is 1 or 2 because Rnd is in
                ' [0, 1); for example, Rnd 0.7 gives Int(2.4) = 2, so the moved piece's number is
                ' written first. Only the order of the factors changes.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                    calcul1.signe1.Text = "x"

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                    calcul1.signe1.Text = "x"

                End If

            ElseIf operation = 4 Then ' division
                ' Division also puts the larger number first, so the row shows, for example, 5 : 1
                ' rather than 1 : 5.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = ":"

            End If


            ' Row 2 pairs the right neighbour's g number with chiffre1d. It follows the same rules
            ' as row 1: larger first for - and :, and random order for x.
            If trd1 = 1 Then


                If operation = 1 Then

                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"


                Else
                    If operation = 2 Then 'soustraction
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g

                        End If
                        calcul1.signe2.Text = "-"

                    Else
                        If operation = 3 Then  '*
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul1.chiffre3.Text = chiffre3g
                                calcul1.chiffre4.Text = chiffre1d

                            Else
                                calcul1.chiffre3.Text = chiffre1d
                                calcul1.chiffre4.Text = chiffre3g

                            End If
                            calcul1.signe2.Text = "x"


                        Else
                            If operation = 4 Then ' division
                                If chiffre3g > chiffre1d Then
                                    calcul1.chiffre3.Text = chiffre3g
                                    calcul1.chiffre4.Text = chiffre1d
                                Else
                                    calcul1.chiffre3.Text = chiffre1d
                                    calcul1.chiffre4.Text = chiffre3g

                                End If
                                calcul1.signe2.Text = ":"
                            End If

                        End If
                    End If

                End If
            End If

            ' Row 3 pairs the lower neighbour's h number with chiffre1b under the same operation
            ' rules.
            If trh1 = 1 Then


                If operation = 1 Then

                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"


                Else
                    If operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h

                        End If
                        calcul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then  '*
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul1.chiffre5.Text = chiffre4h
                                calcul1.chiffre6.Text = chiffre1b

                            Else
                                calcul1.chiffre5.Text = chiffre1b
                                calcul1.chiffre6.Text = chiffre4h

                            End If
                            calcul1.signe3.Text = "x"

                        Else
                            If operation = 4 Then ' division
                                If chiffre4h > chiffre1b Then
                                    calcul1.chiffre5.Text = chiffre4h
                                    calcul1.chiffre6.Text = chiffre1b
                                Else
                                    calcul1.chiffre5.Text = chiffre1b
                                    calcul1.chiffre6.Text = chiffre4h

                                End If
                                calcul1.signe3.Text = ":"
                            End If

                        End If
                    End If
                End If

            End If
            ' A side with no neighbour shows / in its row, and its result box is disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, leaving row 1 as the only
            ' calculation on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each shown number gets a label of nombrechiffre followed
            ' by x. Rows filled with / get no label from this handler.
            If chiffremultiple = 1 Then

                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If


        '.........................................................RESULTAT triangle2_1...................................................

        If trg1 = 0 Then

            ' Phase 2 runs only when phase 1 found no anchor. It looks for a placed triangle about
            ' 30 px to the right and reads that triangle's g edge, which meets the moved piece's
            ' right side (chiffre1d).
            For a = 1 To 61 'triangle*_2
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' The same 10 px window, now centred 30 px left of the candidate.
                                ' A candidate at Top 195, Left 155 accepts the piece for Left 115
                                ' to 135 and Top 185 to 205, then snaps it to Left 125.
                                If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left - 30) <= 10 And triangle41_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only couleur 2 or 4 is accepted on a g edge, the same set as
                                    ' phase 1's right-neighbour test.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_1.Top = ctrl.Top
                                        triangle41_1.Left = ctrl.Left - 30
                                        triangle41_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    ' The other side neighbour lies 30 px further left. After a
                                    ' snap to Left 125, that is a triangle at Left 95 with the
                                    ' same Top. Its d edge accepts couleur 1 to 4, and its number
                                    ' is paired with chiffre1g.
                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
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
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    ' This lower-neighbour test matches phase 1's: 53 px down at
                                    ' the same Left, with an h colour of 1 or 4.
                                    If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next


            End If
            ' The same occupancy check as in phase 1, run even when phase 2 found nothing; a match
            ' sends the piece home and ends the handler.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The second result form is filled like the first. Row 1 pairs chiffre2g from the
            ' right-hand anchor with chiffre1d, and row 2 pairs chiffre3d from the left neighbour
            ' with chiffre1g.
            If trg2 = 1 Then


                calcul2 = New calculseul
                calcul2.Show()

                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"


                Else
                    If operation = 2 Then 'soustraction
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g

                        End If
                        calcul2.signe1.Text = "-"

                    Else
                        If operation = 3 Then  '*
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul2.chiffre1.Text = chiffre2g
                                calcul2.chiffre2.Text = chiffre1d

                            Else
                                calcul2.chiffre1.Text = chiffre1d
                                calcul2.chiffre2.Text = chiffre2g

                            End If
                            calcul2.signe1.Text = "x"


                        Else
                            If operation = 4 Then ' division
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g

                                End If
                                calcul2.signe1.Text = ":"
                            End If

                        End If
                    End If

                End If


                ' Row 2 appears only when a left neighbour was found; otherwise the / placeholders
                ' further down take its place.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"


                    Else
                        If operation = 2 Then 'soustraction
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d

                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then  '*
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre3.Text = chiffre3d
                                    calcul2.chiffre4.Text = chiffre1g

                                Else
                                    calcul2.chiffre3.Text = chiffre1g
                                    calcul2.chiffre4.Text = chiffre3d

                                End If
                                calcul2.signe2.Text = "x"

                            Else
                                If operation = 4 Then ' division
                                    If chiffre3d > chiffre1g Then
                                        calcul2.chiffre3.Text = chiffre3d
                                        calcul2.chiffre4.Text = chiffre1g
                                    Else
                                        calcul2.chiffre3.Text = chiffre1g
                                        calcul2.chiffre4.Text = chiffre3d

                                    End If
                                    calcul2.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If

                End If


                ' Row 3 uses the lower neighbour exactly as the first form does.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"


                    Else
                        If operation = 2 Then 'soustraction
                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h
                                calcul2.chiffre6.Text = chiffre1b
                            Else
                                calcul2.chiffre5.Text = chiffre1b
                                calcul2.chiffre6.Text = chiffre4h

                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then  '*
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4h
                                    calcul2.chiffre6.Text = chiffre1b

                                Else
                                    calcul2.chiffre5.Text = chiffre1b
                                    calcul2.chiffre6.Text = chiffre4h

                                End If
                                calcul2.signe3.Text = "x"

                            Else
                                If operation = 4 Then ' division
                                    If chiffre4h > chiffre1b Then
                                        calcul2.chiffre5.Text = chiffre4h
                                        calcul2.chiffre6.Text = chiffre1b
                                    Else
                                        calcul2.chiffre5.Text = chiffre1b
                                        calcul2.chiffre6.Text = chiffre4h

                                    End If
                                    calcul2.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If

                End If

                ' Missing rows are blanked and their result boxes disabled, just as on the first
                ' form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False

                End If
                ' The number labels are added only for rows that hold real values.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"

                    End If
                End If


            End If
        End If


        '.........................................................RESULTAT triangle3_1...................................................

        If trg1 = 0 And trg2 = 0 Then


            ' Phase 3 runs only when neither side gave an anchor. It looks for a placed triangle
            ' below, whose h edge meets the moved piece's bottom (chiffre1b).
            For a = 1 To 61 'triangle3_2
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' The window is centred 53 px above the candidate. For a candidate
                                ' at Top 300, Left 95, the expression Top - 300 + 53 stays within
                                ' 10 for Top 237 to 257, and the piece snaps to Top 247, Left 95.
                                If triangle41_1.Top - ctrl.Top + 53 <= 10 And triangle41_1.Top - ctrl.Top + 53 >= -10 And triangle41_1.Left - ctrl.Left <= 10 And triangle41_1.Left - ctrl.Left >= -10 Then
                                    ' h edges accept couleur 1 or 4, as in the lower-neighbour
                                    ' checks of the other phases.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping to exact coordinates lets the neighbour tests
                                        ' that follow use plain equality.
                                        triangle41_1.Top = ctrl.Top - 53
                                        triangle41_1.Left = ctrl.Left
                                        triangle41_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Left neighbour at exactly 30 px to the left on the same Top; its d number is paired
            ' with chiffre1g in row 2.
            If trg3 = 1 Then

                For c = 1 To 61 'triangle3_3
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Right-neighbour test: a placed triangle exactly 30 px to the right on the same Top,
            ' with a g colour of 2 or 4. A wrong colour undoes the drop.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle41_1.Left + 30 = ctrl3.Left And triangle41_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' The same occupancy check again; a match sends the piece home and ends the handler
            ' before calcul3 is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The third result form. Row 1 pairs chiffre2h from the triangle below with chiffre1b,
            ' and the remaining rows follow the same layout rules as the other forms.
            If trg3 = 1 Then



                calcul3 = New calculseul
                calcul3.Show()

                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"


                Else
                    If operation = 2 Then 'soustraction
                        If chiffre2h > chiffre1b Then
                            calcul3.chiffre1.Text = chiffre2h
                            calcul3.chiffre2.Text = chiffre1b
                        Else
                            calcul3.chiffre1.Text = chiffre1b
                            calcul3.chiffre2.Text = chiffre2h

                        End If
                        calcul3.signe1.Text = "-"

                    Else
                        If operation = 3 Then  '*
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2h
                                calcul3.chiffre2.Text = chiffre1b

                            Else
                                calcul3.chiffre1.Text = chiffre1b
                                calcul3.chiffre2.Text = chiffre2h

                            End If
                            calcul3.signe1.Text = "x"


                        Else
                            If operation = 4 Then ' division
                                If chiffre2h > chiffre1b Then
                                    calcul3.chiffre1.Text = chiffre2h
                                    calcul3.chiffre2.Text = chiffre1b
                                Else
                                    calcul3.chiffre1.Text = chiffre1b
                                    calcul3.chiffre2.Text = chiffre2h

                                End If
                                calcul3.signe1.Text = ":"
                            End If

                        End If
                    End If

                End If

                ' Row 2 reads chiffre3d, the left neighbour's d number.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"


                    Else
                        If operation = 2 Then 'soustraction
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d

                            End If
                            calcul3.signe2.Text = "-"

                        Else
                            If operation = 3 Then  '*
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre3.Text = chiffre3d
                                    calcul3.chiffre4.Text = chiffre1g

                                Else
                                    calcul3.chiffre3.Text = chiffre1g
                                    calcul3.chiffre4.Text = chiffre3d

                                End If
                                calcul3.signe2.Text = "x"


                            Else
                                If operation = 4 Then ' division
                                    If chiffre3d > chiffre1g Then
                                        calcul3.chiffre3.Text = chiffre3d
                                        calcul3.chiffre4.Text = chiffre1g
                                    Else
                                        calcul3.chiffre3.Text = chiffre1g
                                        calcul3.chiffre4.Text = chiffre3d

                                    End If
                                    calcul3.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                If trh3 = 1 Then


                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"


                    Else
                        If operation = 2 Then 'soustraction
                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h
                                calcul3.chiffre6.Text = chiffre1b
                            Else
                                calcul3.chiffre5.Text = chiffre1b
                                calcul3.chiffre6.Text = chiffre4h

                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then  '*
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4h
                                    calcul3.chiffre6.Text = chiffre1b

                                Else
                                    calcul3.chiffre5.Text = chiffre1b
                                    calcul3.chiffre6.Text = chiffre4h

                                End If
                                calcul3.signe3.Text = "x"

                            Else
                                If operation = 4 Then ' division
                                    If chiffre4h > chiffre1b Then
                                        calcul3.chiffre5.Text = chiffre4h
                                        calcul3.chiffre6.Text = chiffre1b
                                    Else
                                        calcul3.chiffre5.Text = chiffre1b
                                        calcul3.chiffre6.Text = chiffre4h

                                    End If
                                    calcul3.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If


                End If

                ' Rows without a matching neighbour are blanked and disabled, as on the other
                ' forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The number labels are added only for rows backed by a neighbour.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' A piece counts as placed when any phase docked it. Drops cancelled by a rejection never
        ' get here, because they leave through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' compteurtriangle is a running total across releases; it is incremented and then
            ' shown in the compteur control.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor in any phase, the piece returns home. This handler did not disable it on
        ' this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'triangle de départ si aucune relation

            triangle41_1.Top = triangle41_2.Top
            triangle41_1.Left = triangle41_2.Left

        End If
    End Sub

End Class
