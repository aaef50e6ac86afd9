' Handles the release of the dragged triangle9_5 piece on Panel1, deciding whether it snaps beside
' pieces already placed and, if it does, opening a calculation form for the edges that meet. Three
' layouts are tried in turn: the piece to the right of a placed anchor, then to its left, then
' above it. Each layout first snaps to an anchor within 10 pixels, then looks for neighbours at
' exact offsets whose couleur value must fall in an allowed set. Any rejection sends the piece
' back to triangle9_2's position and leaves the handler. Results pass through shared form fields
' (the trg/trd/trh flags, the chiffre values, couleur, chiffre, operation), and an accepted
' placement fills one calculseul form and bumps the placement counter.
Imports AxTransPicture ' bibliothèque des fonctions tricyclables :
Imports System.IO ' bibliothèque des fonctions fichiers textes, etc...
Imports VB = Microsoft.VisualBasic

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Only button values 2 and 1 get special handling: any other button still runs the full
    ''' placement logic below, but without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle9_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_5.MouseUpEvent
        ' One form variable per layout. The layouts are mutually exclusive (layout 2 needs trg1 =
        ' 0, layout 3 needs trg1 and trg2 = 0), so at most one calculseul form opens per release.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' A right click does not go on to the placement checks below; it only swaps triangle9_5 for
        ' triangle9_6.
        If e.button = 2 Then 'afficher face jaune quand clic

            ' This handler does not move triangle9_6, so it appears wherever it already sits; only
            ' visibility and z-order change.
            triangle9_5.Visible = False
            triangle9_6.Visible = True
            ' BringToFront keeps triangle9_6 above any overlapping pieces in Panel1, so it is the
            ' one that receives later clicks.
            triangle9_6.BringToFront()
            ' Leaving here skips the flag resets too, so a right click leaves the trg/trd/trh and
            ' chiffre fields exactly as the previous release set them.
            Exit Sub

        End If

        ' _mouseDown is a shared form field; it is cleared only for the left button, before any
        ' placement check can exit early.
        If e.button = 1 Then _mouseDown = False

        '<<<<<<<<<<<<<<<<<<<<Variables Réinitialisent au début de la deuxième opération (approchant les triangles)>>>>>>>>>>>>>>>>>>>>>>>>

        trg1 = 0 : trd1 = 0 : trh1 = 0 '<<<<< variables pour connaitre les triangles qui sont apellés dans le premier schéma (gauche, droite et haut)>>>>>>>>>>>>>>>>>>>>
        ' trgN records that layout N found an anchor, trdN a side neighbour and trhN a vertical
        ' neighbour. All must start at 0, because later blocks test them to pick the layout and
        ' the form rows; a 1 left from a previous release would skip layouts or fill rows with
        ' stale values.
        trg2 = 0 : trd2 = 0 : trh2 = 0 '<<<<< variables pour connaitre les triangles qui sont apellés dans le deuxième schéma (gauche, droite et haut)>>>>>>>>>>>>>>>>>>>>
        ' The chiffre1g, chiffre1d and chiffre1b values set next (9, 5 and 4) are this piece's own
        ' numbers. They are paired in the forms with the value read from whichever neighbour edge
        ' touches the matching side.
        trg3 = 0 : trd3 = 0 : trh3 = 0 '<<<<< variables pour connaitre les triangles qui sont apellés dans le troisième schéma (gauche, droite et haut)>>>>>>>>>>>>>>>>>>>>

        '<<<<<<<<<<<<<<<<<<<<<<<<<Variables Réinitialisent les chiffres des triangles ( si on revient sur l'ancienne opération)>>>>>>>>>>>>>>>>>>>>>>>>>>

        chiffre1g = 9 : chiffre1d = 5 : chiffre1b = 4

        '<<<<<Comparer (vérifier) s'il y'a une entrée possible à côté da triangle (gauche, droite et haut) pour le premier graphismes>>>>>>>>
        For a = 1 To 61
            ' Layout 1 scan: candidate anchors are named with even suffixes only (triangle1_2 up
            ' to triangle61_6, 183 names). For each name the whole Panel1.Controls collection is
            ' walked, so cost grows with names times controls.
            For b = 2 To 6 Step 2
                ' Example: a = 12, b = 4 gives "triangle12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a placed piece, since this handler
                        ' disables triangle9_5 when it snaps. The Top test also requires the
                        ' anchor to lie above socle1 by at least one piece height; for example,
                        ' socle1.Top 500 and a height of 53 require Top below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" yields the key "coul12_4d". The "d" suffix selects
                            ' the anchor's right edge, because in this layout the piece sits on
                            ' the anchor's right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is called with couleur1 set, and the shared couleur
                            ' field is tested right after it; the call must stay between these two
                            ' steps.
                            couleur_triangle()
                            ' Tolerance window of ±10 pixels on both axes around the spot 30
                            ' pixels right of the anchor. Example: anchor at Left 100, Top 200,
                            ' piece dropped at Left 137, Top 195 gives 137 - 130 = 7 and -5, both
                            ' inside, so it snaps to (130, 200).
                            If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left + 30) <= 10 And triangle9_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Right-edge codes accepted: 3 or 4. Code 4 is accepted by every
                                ' edge test in this handler, while 1, 2 and 3 each fit only one
                                ' kind of edge.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre reuses the same key as couleur1. chiffrage is
                                    ' expected to leave the edge number in chiffred, which is
                                    ' copied immediately because the next scan calls chiffrage
                                    ' again and overwrites the shared result.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact coordinates is what lets the neighbour
                                    ' tests below use strict equality (Left + 30, Top + 53)
                                    ' instead of a tolerance.
                                    triangle9_5.Top = ctrl.Top : triangle9_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so later scans
                                    ' (including this piece's own future releases) treat it like
                                    ' any other settled triangle.
                                    triangle9_5.Enabled = False
                                    ' The scan does not stop on a match. A later anchor inside the
                                    ' window re-snaps the piece and overwrites chiffre2d, so the
                                    ' last match in name order wins.
                                    trg1 = 1

                                Else
                                    ' Rejection puts the piece back on triangle9_2's spot. Exit
                                    ' Sub skips every later pass, so no form opens and the counter
                                    ' is unchanged.
                                    triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Side neighbour scans run only after an anchor has fixed the piece's exact position.
        If trg1 = 1 Then
            '<<<<<Comparer (vérifier) s'il y'a une entrée possible à côté da triangle (gauche, droite et haut) pour le deuxième graphismes>>>>>>>>
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact match, no tolerance. Continuing the example, a piece
                                ' snapped to (130, 200) needs a placed neighbour at exactly Left
                                ' 160, Top 200.
                                If triangle9_5.Left + 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                    ' The neighbour's left edge (key suffix "g") must show code 1
                                    ' or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d (5) in row 2 of
                                        ' the form.
                                        chiffre3g = chiffreg

                                        ' The scan keeps going after a match, so a second control
                                        ' at the same spot would overwrite chiffre3g.
                                        trd1 = 1 '<<variable triangle droite deuxième graphisme>>
                                    Else
                                        ' Unlike the anchor rejection, this one also re-enables
                                        ' the piece, undoing the disable applied when it snapped.
                                        triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            End If


        '<<<<<Comparer (vérifier) s'il y'a une entrée possible à côté da triangle (gauche, droite et haut) pour le troisième graphismes>>>>>>>>

        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' The piece below shares the same Left and sits 53 pixels lower.
                                ' Example: piece Top 200 needs a neighbour at Top 253.
                                If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then
                                    ' The lower neighbour's top edge (key suffix "h") must show
                                    ' code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is later paired with chiffre1b (4) in row 3.
                                        chiffre4h = chiffreh

                                        ' trh1 only fills row 3; it does not affect whether the
                                        ' form opens, which depends on trg1 alone.
                                        trh1 = 1
                                    Else
                                        triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        '<<<<Comparer (vérifier) s'il y'a une entrée possible à côte du triangle (gauche, droite et haut) si il y'a rien enlever le triangle>>>>
        For h = 1 To 61
            ' Overlap check on the odd-suffix names (_1, _3, _5). Any placed one sitting at
            ' exactly this piece's coordinates rejects the release. It also runs when no anchor
            ' was found, testing the raw drop position.
            For I = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(I)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle9_5, which has an odd suffix itself,
                            ' from matching its own position.
                            If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                triangle9_5.Enabled = True
                                triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                triangle9_5.Enabled = True

                                ' Leaving here happens after any snap but before the form and
                                ' counter, so an overlapping drop leaves no trace except the
                                ' shared values already copied.
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Form filling for layout 1: row 1 is always filled, rows 2 and 3 only when their
        ' neighbour flags are set.
        If trg1 = 1 Then
            ' A new calculseul is created on every accepted release. Show is non-modal, so the
            ' handler keeps running and fills the labels while the form is already visible.
            calc = New calculseul()
            calc.Show()

            ' operation selects the symbol: 1 plus, 2 minus, 3 times, 4 divide. Any other value
            ' leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                ' Row 1 pairs the anchor's right-edge number with this piece's left value, 9.
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the shown difference is not
                ' negative. Example: chiffre2d 3 gives "9 - 3".
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd 0.7
                ' gives Int(2.4) = 2, which puts the piece's own value first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division also puts the larger value first. Example: chiffre2d 3 gives "9 : 3".
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"

            End If


            ' Row 2 pairs the right neighbour's left-edge number with this piece's right value, 5,
            ' using the same operand rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"

                End If

            End If
            ' Row 3 pairs the lower neighbour's top-edge number with this piece's bottom value, 4.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If

                    calc.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"

                End If

            End If
            ' With no side neighbour, row 2 shows "/" and resultat2 is disabled so that row cannot
            ' be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False

            End If
            ' Same treatment for row 3 when there is no lower neighbour.
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False

            End If


            ' When only row 1 exists, the total is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False

            End If

            '<<<<<<<<<<<<<<<< si c'est multiple on va mettre x devant les chiffres (3) donc il nous reste que de faire des calcules pour ces chiffres>>>>>>>

            If chiffremultiple = 1 Then
                ' Multiplier prefixes built from nombrechiffre. Example: nombrechiffre 3 gives "3
                ' x". Only the label pairs of filled rows get a prefix.
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' Layout 2 runs only when layout 1 found no anchor. Here the piece sits on an anchor's
        ' left.
        If trg1 = 0 Then
            '<<<<<Comparer (vérifier) s'il y'a une entrée possible à coté du triangle (gauche, droite et haut) pour le 4eme graphisme gauche>>>>>>>>
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Suffix "g" selects the anchor's left edge, the side that touches
                                ' this piece.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Window around the spot 30 pixels left of the anchor. Example:
                                ' anchor Left 100 targets Left 70; a drop at 62 gives 62 - 70 =
                                ' -8, inside ±10.
                                If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left - 30) <= 10 And triangle9_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Left-edge codes accepted: 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is paired in row 1 with chiffre1d (5), because
                                        ' the piece's right side touches the anchor.
                                        chiffre2g = chiffreg
                                        triangle9_5.Top = ctrl.Top : triangle9_5.Left = ctrl.Left - 30
                                        triangle9_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared field; it is set only here and not
                                        ' read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' This rejection does not re-enable the piece, matching
                                        ' the layout 1 anchor rejection.
                                        triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '<<<<<Comparer (vérifier) s'il y'a une entrée possible à coté du triangle (gauche, droite et haut) pour le 5eme graphisme droite >>>>>>>>
            If trg2 = 1 Then
                ' Side neighbour for layout 2: a placed piece exactly 30 pixels to the left, whose
                ' right edge (suffix "d") touches this piece's left side.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                        ' Right-edge codes 3 or 4. The number copied to chiffre3d
                                        ' is paired with chiffre1g (9) in row 2.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Lower neighbour test for layout 2 is identical to layout 1: same Left, 53 pixels
            ' lower, top edge code 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same odd-suffix overlap check as in layout 1, here after the layout 2 snap.
            For h = 1 To 61
                For I = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(I)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            '<<<<<<<<<<<<<<<<<<<<<<<<<< résultat et les chiffres des triangles 2>>>>>>>>>>>>>>>>>>>>>>>>>>>
            If trg2 = 1 Then
                ' Filling for layout 2 mirrors layout 1, with row 1 pairing the anchor's left-edge
                ' number with this piece's right value, 5.
                calc2 = New calculseul()
                calc2.Show()

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"

                End If


                ' Row 2 pairs chiffre3d with 9, since the left neighbour touches this piece's left
                ' side.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If

                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"

                    End If

                End If
                ' Empty rows and total are blanked with "/" and disabled, as in layout 1.
                If trd2 = 0 Then

                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False

                End If


                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False

                End If

                '<<<<<<<<<<<<<<<<<<<<<<<<<< si c'est multiple on va mettre x devant les chiffres (3) donc il nous reste que de faire des calcules pour ces chiffres>>>>>
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If

        ' Layout 3 runs only when neither horizontal layout found an anchor. Here the piece sits
        ' directly above an anchor.
        If trg1 = 0 And trg2 = 0 Then

            '<<<<<Comparer (vérifier) s'il y'a une entrée possible à coté du triangle (gauche, droite et haut) pour le 6eme graphisme haut>>>>>>>>
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The +53 shifts the target to 53 pixels above the anchor, with
                                ' the same Left. Example: anchor Top 300 targets 247; a drop at
                                ' Top 250 gives 250 - 300 + 53 = 3, inside ±10.
                                If triangle9_5.Top - ctrl.Top + 53 <= 10 And triangle9_5.Top - ctrl.Top + 53 >= -10 And triangle9_5.Left - ctrl.Left <= 10 And triangle9_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's top edge (suffix "h") must show code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h is paired in row 1 with chiffre1b (4), this
                                        ' piece's bottom value.
                                        chiffre2h = chiffreh
                                        ' Snaps to exactly 53 pixels above the anchor, so the side
                                        ' scans can use strict equality.
                                        triangle9_5.Top = ctrl.Top - 53 : triangle9_5.Left = ctrl.Left
                                        triangle9_5.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours for layout 3: the one 30 pixels to the left must show right-edge
            ' code 3 or 4.
            If trg3 = 1 Then
                '<<<<<Comparer (vérifier) s'il y'a une entrée possible à coté du triangle (gauche, droite et haut) pour le 7eme graphisme droite >>>>>>>>
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True

                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The neighbour 30 pixels to the right must show left-edge code 1 or 4. Both side
            ' scans set the same flag, trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle9_5.Left + 30 = ctrl3.Left And triangle9_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True

                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check again, against the position set by the layout 3 snap.
            For h = 1 To 61
                For I = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(I)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling for layout 3: row 1 uses the vertical pairing, row 2 reads chiffre3d
            ' against chiffre1g (9).
            If trg3 = 1 Then
                calc3 = New calculseul()
                calc3.Show()

                ' Row 1 pairs the anchor's top-edge number with 4. Subtraction and division put
                ' the larger value first; multiplication picks the order at random.
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If

                    calc3.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"

                End If


                ' Operand ordering in row 2 follows the same rules as every other row: larger
                ' first for minus and divide, random order for times.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If

                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"

                    End If

                End If

                ' Unfilled rows and the total are blanked and disabled, as in the other layouts.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False

                End If


                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False

                End If

                ' Multiplier prefixes for layout 3 follow the same pattern, limited to the rows
                ' whose flags are set.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If

        ' The counter rises once per accepted release, whichever layout succeeded. Rejected drops
        ' leave the handler earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
        ' With no anchor in any layout, the piece returns to triangle9_2's position. It stays
        ' enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_5.Top = triangle9_2.Top : triangle9_5.Left = triangle9_2.Left

        End If

    End Sub

End Class
