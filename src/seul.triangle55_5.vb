' Handles the release of the draggable piece triangle55_5 on Panel1. It looks for an already
' placed triangle next to the drop point, snaps the piece against it, and opens a calculseul form
' holding up to three number pairs to work out. Placed pieces are found by their triangleN_M names
' and Enabled = False, and their colour codes and side numbers pass through the shared fields
' couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh around calls to couleur_triangle and
' chiffrage. Three placements are tried in a fixed order: to the right of an anchor, then to its
' left, then above it, each one only when the earlier ones found nothing. A rejected drop sends
' the piece back to where triangle55_2 sits, and an accepted one raises the counter shown in
' compteur.
Imports System.Media
Imports System.Math
Imports System.Security.Permissions
Imports Microsoft.Win32

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs each time a mouse button is released over triangle55_5. The result is a new board
    ''' position for the piece, a calculseul form, or both. Every early Exit Sub skips the counter
    ''' and the final reset at the end, so each rejection path must move the piece back itself.
    ''' </summary>
    Private Sub triangle55_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) _
        Handles triangle55_5.MouseUpEvent
        ' Button value 2 hides this triangle and shows triangle55_6 in its place. The handler leaves
        ' here, so the checks below do not run on triangle55_5.
        If e.button = 2 Then
            triangle55_5.Visible = False
            triangle55_6.Visible = True
            triangle55_6.BringToFront()
            Exit Sub
        End If

        ' Only button value 1 clears _mouseDown. The field is shared with the rest of the class,
        ' so a release with any other button value past this point leaves it as it was.
        If e.button = 1 Then _mouseDown = False

        'salles des machines

        trg1 = 0
        ' The nine flags are class fields, not locals, so they are cleared here on every release.
        ' Stale values from an earlier drop would otherwise open a calculseul form or fill rows
        ' that this drop never matched. Suffix 1 marks the right-of-anchor pass, 2 the left-of
        ' pass, and 3 the above pass. Within each pass, trg marks the anchor, trd a side neighbour
        ' and trh the piece below.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers this piece contributes. chiffre1g is paired with a
        ' neighbour's d-side number, chiffre1d with a g-side number, and chiffre1b with an h-side
        ' number when the calculseul rows are filled below.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 1

        'vérification triangle à gauche
        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are scanned as anchors, for every index from 1 to 61.
            ' That makes 183 candidate names, and each one is compared against every control in
            ' Panel1.
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 build the name "triangle12_4".
                triangle = "triangle" & a & "_" & b

                ' The controls are matched by name, so a candidate name that no control carries is
                ' simply skipped without error.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a piece counts as already placed, because this
                        ' handler disables triangle55_5 when it snaps. Only pieces whose Top is at
                        ' least one triangle1_1 height above socle1's Top can serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For "triangle12_4" this gives "12_4", so couleur1 becomes
                            ' "coul12_4d". The length of 12 only needs to be long enough to reach
                            ' the end of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so the call has to stay between the two.
                            couleur_triangle()
                            ' The piece is accepted if it lies within 10 pixels in both directions
                            ' of the spot 30 pixels right of the anchor, at the same height. For
                            ' example, an anchor at Left 100 and Top 200 gives a target of Left
                            ' 130. A drop at Left 136 and Top 195 gives differences of 6 and -5,
                            ' which passes.
                            If triangle55_5.Top - ctrl.Top <= 10 And triangle55_5.Top - ctrl.Top >= -10 And triangle55_5.Left - (ctrl.Left + 30) <= 10 And triangle55_5.Left - (ctrl.Left + 30) >= -10 Then
                                'si c'est un troisème chiffre de droite
                                If couleur = 3 Or couleur = 4 Then
                                    ' The same "coul…d" key goes through chiffrage. The code then
                                    ' reads chiffred, so this number is the anchor's d-side value.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the side and below
                                    ' checks further on use strict equality instead of a
                                    ' tolerance. Disabling the piece marks it as placed for later
                                    ' drops.
                                    triangle55_5.Top = ctrl.Top
                                    triangle55_5.Left = ctrl.Left + 30
                                    triangle55_5.Enabled = False
                                    ' The scan does not stop after a match. Any later anchor tests
                                    ' run against the position the piece was just snapped to.
                                    trg1 = 1
                                    'triangle de droite à rechercher
                                Else
                                    ' An anchor within range whose d-side colour is not 3 or 4
                                    ' rejects the drop. The piece goes back to triangle55_2's
                                    ' position, and the handler leaves before the counter or any
                                    ' form.
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'si c'est un triangle de gauche
        If trg1 = 1 Then
            'vérification triangle à droite
            For c = 1 To 61
                ' This pass looks for a second placed piece, exactly 30 pixels to the right of the
                ' snapped piece and at the same Top. It scans the same even-suffixed names as the
                ' anchor search.
                For d = 2 To 6 Step 2
                    ' The name here is rebuilt from the new loop indices c and d, so it is
                    ' independent of the anchor's name.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this one has no height limit against
                            ' socle1.
                            If ctrl2.Enabled = False Then
                                ' The suffix "g" asks for the neighbour's g-side colour, because
                                ' that side faces the snapped piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality works only because the piece was snapped to
                                ' whole offsets just before. An anchor at Left 100 puts the piece
                                ' at 130, so a neighbour must sit exactly at Left 160 with the
                                ' same Top.
                                If triangle55_5.Left + 30 = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then
                                    ' A g-side colour of 2 or 4 is accepted. Any other value
                                    ' rejects the whole drop, even though the anchor already
                                    ' matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the neighbour's g-side number for the
                                        ' second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        ' Re-enabling undoes the snap, so the rejected piece can
                                        ' be dragged again and is no longer treated as placed.
                                        triangle55_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'si c'est un triangle de gauche
        If trg1 = 1 Then
            'vérification triangle en haut
            For f = 1 To 61
                ' This pass looks for a placed piece exactly 53 pixels lower than the snapped
                ' piece and at the same Left.
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "h" suffix selects the lower piece's h-side colour and
                                ' number.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with the piece snapped at Top 200, a piece at Top
                                ' 253 and the same Left qualifies.
                                If triangle55_5.Top + 53 = ctrl3.Top And triangle55_5.Left = ctrl3.Left Then
                                    ' Any colour from 1 to 4 is accepted. Any other value, for
                                    ' example 0, rejects the drop and resets the piece.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the same field the left-of pass writes
                                        ' later, and it feeds the third row of the form.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        triangle55_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'vérification triangle sans couleur
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 are scanned here. If any placed piece with such a name sits
            ' at exactly the same Top and Left as triangle55_5, the drop is rejected. This check
            ' runs whether or not an anchor was found.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle55_5 itself is among the odd
                            ' names, 55 with suffix 5. Once snapped it is disabled and sits at its
                            ' own position, so without the exclusion every snap would reject
                            ' itself.
                            If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then
                                triangle55_5.Enabled = True
                                triangle55_5.Top = triangle55_2.Top
                                triangle55_5.Left = triangle55_2.Left
                                triangle55_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'si c'est un triangle de gauche
        If trg1 = 1 Then
            ' A fresh calculseul form is created and shown on each accepted drop. Its labels are
            ' filled after Show, so the values appear on a form that is already visible.
            Dim calculseul As New calculseul()
            calculseul.Show()
            ' Timer2 and valide.Text = "1" are shared signals for code elsewhere in the class.
            ' They are set before any label is filled.
            Timer2.Enabled = True
            valide.Text = "1"

            ' The operation code picks how the first pair is written. 1 puts the anchor's number
            ' first with "+". 2 and 4 put the larger of the two first, as the code compares them,
            ' so 8 and 3 always read "8 - 3". 3 picks the order at random with "x".
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With chiffre1g fixed at 8, a chiffre2d of 3 fails the test, so the form shows 8
                ' then 3.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. Randomize reseeds from the system timer just
                ' before.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If


            ' The second row is filled only when a side neighbour matched. It pairs that
            ' neighbour's g-side number with this piece's chiffre1d, using the same ordering rules
            ' as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The coin flip is drawn again for this row, so each row's order is chosen
                    ' independently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If


            ' The third row pairs the lower piece's number with chiffre1b, again following the
            ' operation code.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' With no side neighbour, the second row shows "/" in both number slots and the result
            ' box. That result box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If

            ' Without a lower piece, the third row is blanked and disabled the same way.
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' With only the first row filled there is nothing to total, so the total box is
            ' blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's labels get nombrechiffre followed by "
            ' x". Blanked rows keep their m labels as the form set them.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' The left-of pass runs only when the right-of pass found no anchor. It mirrors that pass
        ' with the offsets and sides swapped.
        If trg1 = 0 Then
            'partie QUI VA VERIFIER SI 2 TRIANGLES DE GAUCHE COMPLETES
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor test is the same as before: placed, and above socle1 by
                            ' at least one triangle1_1 height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The piece will sit on the anchor's left, so the anchor's g side
                                ' is the one read here.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is now 30 pixels left of the anchor, with the same
                                ' 10-pixel tolerance. An anchor at Left 100 gives a target of 70,
                                ' so a drop at Left 75 passes with a difference of 5.
                                If triangle55_5.Top - ctrl.Top <= 10 And triangle55_5.Top - ctrl.Top >= -10 And triangle55_5.Left - (ctrl.Left - 30) <= 10 And triangle55_5.Left - (ctrl.Left - 30) >= -10 Then
                                    'si c'est un triangle situé à gauche
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g keeps the anchor's g-side number, which is
                                        ' later paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle55_5.Top = ctrl.Top
                                        ' Snapping to exactly 30 left of the anchor is what lets
                                        ' the side and below checks that follow use equality.
                                        triangle55_5.Left = ctrl.Left - 30
                                        triangle55_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. Nothing in this
                                        ' handler clears it.
                                        gauche = 1
                                        'triangle de gauche à rechercher
                                    Else
                                        ' As in the right-of pass, a colour mismatch on the anchor
                                        ' resets the piece and leaves the handler.
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This pass looks for a neighbour exactly 30 pixels further left of the snapped piece.
            ' Its d side faces the piece, so it is read with "d" and must have colour 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with the piece snapped at Left 70, a neighbour
                                    ' must sit exactly at Left 40 with the same Top.
                                    If triangle55_5.Left - 30 = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is the value the second row pairs with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-piece check is the same as in the right-of pass, 53 pixels down at the
            ' same Left, and it writes the shared chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' For example, a piece snapped at Top 200 needs a lower piece
                                    ' at exactly Top 253.
                                    If triangle55_5.Top + 53 = ctrl3.Top And triangle55_5.Left = ctrl3.Left Then
                                        ' As before, any colour from 1 to 4 passes, and anything
                                        ' else rejects the drop.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'vérification triangle sans couleur
            For h = 1 To 61
                ' This is the same overlap test as in the first pass. It runs again because this
                ' pass may have snapped the piece to a new position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The piece's own name is excluded for the same reason as in the
                                ' first pass.
                                If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then
                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is built only when this pass found an anchor. The first row pairs the
            ' anchor's g-side number with chiffre1d, the value this piece gives toward its right.
            If trg2 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1d fixed at 5, an anchor number of 7 puts 7 first and 5 second
                    ' for subtraction and division.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Int(2 * Rnd() + 1) again yields 1 or 2 to choose the order of the product.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row pairs the left neighbour's d-side number with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' The third row is built exactly as in the first pass, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Rows with no match are shown as "/" and their result boxes are disabled, as in
                ' the first pass.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                ' The total is blanked only when both the second and third rows are empty.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first pass, applied only to
                ' rows that were filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        'fin de la partie de la verif de chiffre donc on regarde maintenant vers le haut


        If trg1 = 0 And trg2 = 0 Then
            'partie QUI VA VERIFIER SI 3 TRIANGLES DE GAUCHE COMPLETES
            For a = 1 To 61
                ' The above pass runs only when neither side pass found an anchor. The piece is
                ' tried directly above an anchor, still scanning the even-suffixed names.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor must still be placed and above socle1 by one triangle1_1
                            ' height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h side faces the piece sitting on top of it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is 53 above the anchor, at the same Left. For
                                ' example, an anchor at Top 300 gives a target of 247. A drop at
                                ' Top 250 gives 250 - 300 + 53 = 3, which is within 10 and passes.
                                If triangle55_5.Top - ctrl.Top + 53 <= 10 And triangle55_5.Top - ctrl.Top + 53 >= -10 And triangle55_5.Left - ctrl.Left <= 10 And triangle55_5.Left - ctrl.Left >= -10 Then
                                    ' Any colour from 1 to 4 is accepted for the h side.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h keeps the anchor's h-side number, which the
                                        ' first row pairs with chiffre1b.
                                        chiffre2h = chiffreh
                                        ' This snaps the piece to exactly 53 pixels above the
                                        ' anchor and marks it placed.
                                        triangle55_5.Top = ctrl.Top - 53
                                        triangle55_5.Left = ctrl.Left
                                        triangle55_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' As in the other passes, a colour mismatch on the anchor
                                        ' resets the piece and leaves.
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a neighbour exactly 30 pixels to the left at the same Top, reading
            ' its d side with colour 3 or 4 accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with the piece snapped at Left 100, the
                                    ' neighbour must sit exactly at Left 70.
                                    If triangle55_5.Left - 30 = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is what the second row of this pass shows
                                            ' next to chiffre1g.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for a neighbour exactly 30 pixels to the right at the same Top, reading
            ' its g side with colour 2 or 4 accepted.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' With the piece at Left 100, this neighbour must be exactly
                                    ' at Left 130.
                                    If triangle55_5.Left + 30 = ctrl3.Left And triangle55_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre3g takes this neighbour's number, and trd3 is
                                            ' set to 1 just as the left-side check sets it.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'vérification triangle sans couleur
            For h = 1 To 61
                ' The overlap test runs again for the position this pass may have snapped to, with
                ' the piece's own name excluded.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' A placed odd-suffixed piece at exactly the same Top and Left as
                                ' triangle55_5 rejects the drop and resets it.
                                If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then
                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the anchor's h-side number with chiffre1b under the usual
            ' operation rules.
            If trg3 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1b fixed at 1, any anchor number above 1 goes first for
                    ' subtraction and division.
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row of this pass reads chiffre3d and pairs it with chiffre1g,
                ' whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' The third row depends on trh3 and uses the shared chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked with "/" and their result boxes disabled, as in the
                ' other passes.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                ' The total box is disabled only when neither extra row was filled.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiplier labels follow the same pattern as in the other passes.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        ' At most one pass can set its anchor flag, because each later pass needs the earlier
        ' flags to be 0. So each accepted drop adds exactly 1 to compteurtriangle, and compteur
        ' shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        'remise du triangle en place
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no pass found an anchor, the piece goes back to triangle55_2's position. No
            ' Enabled change is needed here, because the piece was never disabled on this path.
            triangle55_5.Top = triangle55_2.Top
            triangle55_5.Left = triangle55_2.Left

        End If
    End Sub

End Class
