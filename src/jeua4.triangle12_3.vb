' Handles the release of the draggable piece triangle12_3 and tries three ways to attach it to
' triangles already placed in Panel1: to the right of one, to the left of one, or above one. The
' first way that matches snaps the piece into place, disables it, and records the numbers of the
' touching edges. It then checks the exact neighbouring positions for more edges to pair. After
' that it rejects the drop if another placed odd-suffixed piece already sits at the same spot.
' Finally it opens a calculseul form filled with one exercise row per paired edge, formatted
' according to operation. A colour mismatch, an overlap, or no match at all sends the piece back
' to triangle12_2's position.
Imports System.Media
Imports System.Timers
Imports System.Type
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three attempts run in a fixed order: right-of, then left-of only if right-of failed,
    ''' then above only if both failed. Each attempt owns one flag set (trg1/trd1/trh1,
    ''' trg2/trd2/trh2, trg3/trd3/trh3) and one form variable. Every Exit Sub leaves the counter
    ''' untouched and opens no form.
    ''' </summary>
    Private Sub triangle12_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_3.MouseUpEvent

        ' Right button (2) swaps the visible piece for triangle12_4, and the rest of this handler
        ' does not run for triangle12_3.
        If e.button = 2 Then
            triangle12_3.Visible = False : triangle12_4.Visible = True : triangle12_4.BringToFront()
            Exit Sub
        End If
        ' Any button other than the right one reaches this point, but only the left button clears
        ' _mouseDown.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not declared in this handler, so they keep their values between calls.
        ' Zeroing them here stops an earlier drop from making this one look attached.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the piece's own edge numbers, and each is paired with a neighbour on a fixed
        ' side. chiffre1g goes with a triangle on the piece's left, chiffre1d with one on its
        ' right, and chiffre1b with one above or below.
        chiffre1g = 9 : chiffre1d = 1 : chiffre1b = 3
        ' Anchors are looked up by name, triangle1_2 through triangle61_6 with even suffixes only.
        ' For each name, the whole Panel1.Controls collection is scanned for the control carrying
        ' it.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. A control whose Top is
                        ' not above socle1.Top minus triangle1_1.Height is also ignored as an
                        ' anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle12_4 gives couleur1 = "coul12_4d". couleur_triangle is
                            ' called with that key before couleur is read below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" : couleur_triangle()
                            ' The drop counts if the piece lies within 10 px inclusive of the spot
                            ' 30 px right of the anchor. Example: anchor at Top 100, Left 200,
                            ' piece dropped at Top 105, Left 232. The differences are 5 and 2, so
                            ' it snaps to Top 100, Left 230.
                            If triangle12_3.Top - ctrl.Top <= 10 And triangle12_3.Top - ctrl.Top >= -10 And triangle12_3.Left - (ctrl.Left + 30) <= 10 And triangle12_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" key must give colour 2 or 4. Any other colour
                                ' sends the piece back to triangle12_2's position and ends the
                                ' handler without disabling it.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is called with the key in chiffre, and its
                                    ' chiffred result is kept as chiffre2d for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage() : chiffre2d = chiffred
                                    ' Snapping to the exact coordinates lets the neighbour checks
                                    ' below use strict equality. Disabling the piece makes it
                                    ' count as placed for later drops. The loop keeps scanning,
                                    ' and later anchors are compared against the snapped position.
                                    triangle12_3.Top = ctrl.Top : triangle12_3.Left = ctrl.Left + 30 : triangle12_3.Enabled = False : trg1 = 1
                                Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Because the piece is now snapped, the right neighbour must sit exactly 30 px further
        ' right on the same Top. That neighbour's "g" key must give colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' Same key building as above, but with the "g" suffix for the
                                ' neighbour's edge that faces this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" : couleur_triangle()
                                If triangle12_3.Left + 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                    ' A wrong colour re-enables the piece before sending it back,
                                    ' because it was disabled when it snapped.
                                    If couleur = 1 Or couleur = 4 Then
                                        ' chiffre3g feeds row 2 of the form, paired with
                                        ' chiffre1d. trd1 = 1 turns that row on.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage() : chiffre3g = chiffreg : trd1 = 1
                                    Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The triangle below must sit exactly 53 px lower at the same Left, and its "h" key must
        ' give colour 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                If triangle12_3.Top + 53 = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        ' chiffre4h feeds row 3, paired with chiffre1b. trh1 = 1
                                        ' turns that row on.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage() : chiffre4h = chiffreh : trh1 = 1
                                    Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs whether or not the right-of attempt succeeded. It looks at
        ' disabled odd-suffixed controls other than triangle12_3 itself. If one occupies the
        ' piece's exact position, the piece is re-enabled and returned, and no form or count
        ' follows.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                triangle12_3.Enabled = True : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul form is created and shown per successful attach. Its rows are filled
        ' after Show, so the texts change on a visible form.
        If trg1 = 1 Then
            Dim calculseul1 = New calculseul : calculseul1.Show()

            ' Operation 1 shows the anchor's number first, then the piece's, with a plus sign.
            If operation = 1 Then : calculseul1.chiffre1.Text = chiffre2d : calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For operation 2, whichever value compares greater goes into chiffre1. For
                ' example, chiffre2d = 4 and chiffre1g = 9 give 9 - 4.
                If chiffre2d > chiffre1g Then : calculseul1.chiffre1.Text = chiffre2d : calculseul1.chiffre2.Text = chiffre1g
                Else : calculseul1.chiffre1.Text = chiffre1g : calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks the operand order for the multiplication at random.
                Randomize() : mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then : calculseul1.chiffre1.Text = chiffre2d : calculseul1.chiffre2.Text = chiffre1g
                Else : calculseul1.chiffre1.Text = chiffre1g : calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first rule as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then : calculseul1.chiffre1.Text = chiffre2d : calculseul1.chiffre2.Text = chiffre1g
                Else : calculseul1.chiffre1.Text = chiffre1g : calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same per-operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then : calculseul1.chiffre3.Text = chiffre3g : calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then : calculseul1.chiffre3.Text = chiffre3g : calculseul1.chiffre4.Text = chiffre1d
                    Else : calculseul1.chiffre3.Text = chiffre1d : calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then : calculseul1.chiffre3.Text = chiffre3g : calculseul1.chiffre4.Text = chiffre1d
                    Else : calculseul1.chiffre3.Text = chiffre1d : calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then : calculseul1.chiffre3.Text = chiffre3g : calculseul1.chiffre4.Text = chiffre1d
                    Else : calculseul1.chiffre3.Text = chiffre1d : calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the triangle below matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then : calculseul1.chiffre5.Text = chiffre4h : calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then : calculseul1.chiffre5.Text = chiffre4h : calculseul1.chiffre6.Text = chiffre1b
                    Else : calculseul1.chiffre5.Text = chiffre1b : calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then : calculseul1.chiffre5.Text = chiffre4h : calculseul1.chiffre6.Text = chiffre1b
                    Else : calculseul1.chiffre5.Text = chiffre1b : calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then : calculseul1.chiffre5.Text = chiffre4h : calculseul1.chiffre6.Text = chiffre1b
                    Else : calculseul1.chiffre5.Text = chiffre1b : calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' An unpaired row shows "/" in both operands and its result, and the result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then : calculseul1.chiffre3.Text = "/" : calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/" : calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then : calculseul1.chiffre5.Text = "/" : calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/" : calculseul1.resultat3.Enabled = False
            End If
            ' With only row 1 active, the total box is also blanked with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then : calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x". m1 and m2 are always set, m3 to m6 only for rows that are on.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x" : calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then : calculseul1.m3.Text = nombrechiffre & " x" : calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then : calculseul1.m5.Text = nombrechiffre & " x" : calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left-of attempt runs only if the right-of attempt attached nothing.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" : couleur_triangle()
                                ' Mirror of the right-of test. The piece must lie within 10 px of
                                ' the spot 30 px left of the anchor. Example: anchor at Left 200,
                                ' piece at Left 165 gives 165 - 170 = -5, which snaps to Left 170.
                                If triangle12_3.Top - ctrl.Top <= 10 And triangle12_3.Top - ctrl.Top >= -10 And triangle12_3.Left - (ctrl.Left - 30) <= 10 And triangle12_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor's "g" key is the one checked, and it must
                                    ' give colour 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage() : chiffre2g = chiffreg
                                        ' gauche = 1 is set only on this branch, after the snap to
                                        ' ctrl.Left - 30.
                                        triangle12_3.Top = ctrl.Top : triangle12_3.Left = ctrl.Left - 30 : triangle12_3.Enabled = False : trg2 = 1 : gauche = 1
                                    Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour further left must sit exactly 30 px away on the same Top. Its "d" key
            ' must give 2 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If triangle12_3.Left - 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage() : chiffre3d = chiffred : trd2 = 1
                                        Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same 53 px below check as in the first attempt. It reuses chiffre4h and sets trh2
            ' for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                    If triangle12_3.Top + 53 = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage() : chiffre4h = chiffreh : trh2 = 1
                                        Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rejection as before, applied to the left-of position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                    triangle12_3.Enabled = True : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left-of case. Row 1 pairs chiffre2g with chiffre1d, and row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul2 = New calculseul : calculseul2.Show()

                If operation = 1 Then : calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 7 and chiffre1d = 1 give 7 - 1.
                    If chiffre2g > chiffre1d Then : calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d
                    Else : calculseul2.chiffre1.Text = chiffre1d : calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same random 1-or-2 choice as above for the multiplication operand order.
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then : calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d
                    Else : calculseul2.chiffre1.Text = chiffre1d : calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then : calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d
                    Else : calculseul2.chiffre1.Text = chiffre1d : calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' Row 2 of this form uses the left neighbour's number chiffre3d against the
                ' piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then : calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then : calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g
                        Else : calculseul2.chiffre3.Text = chiffre1g : calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then : calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g
                        Else : calculseul2.chiffre3.Text = chiffre1g : calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then : calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g
                        Else : calculseul2.chiffre3.Text = chiffre1g : calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs the lower triangle's chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then : calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then : calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b
                        Else : calculseul2.chiffre5.Text = chiffre1b : calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then : calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b
                        Else : calculseul2.chiffre5.Text = chiffre1b : calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then : calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b
                        Else : calculseul2.chiffre5.Text = chiffre1b : calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Same "/" blanking for rows that found no partner.
                If trd2 = 0 Then : calculseul2.chiffre3.Text = "/" : calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/" : calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then : calculseul2.chiffre5.Text = "/" : calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/" : calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then : calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Same nombrechiffre labelling, limited to active rows.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x" : calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then : calculseul2.m3.Text = nombrechiffre & " x" : calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then : calculseul2.m5.Text = nombrechiffre & " x" : calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The above attempt runs only when neither side attempt attached.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same anchor filter applies: disabled, even suffix, and above
                            ' socle1.Top minus triangle1_1.Height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's "h" key must give colour 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" : couleur_triangle()
                                ' The piece must lie within 10 px of 53 px above the anchor at the
                                ' same Left. Example: anchor Top 200, piece Top 150 gives 150 -
                                ' 200 + 53 = 3, which snaps to Top 147.
                                If triangle12_3.Top - ctrl.Top + 53 <= 10 And triangle12_3.Top - ctrl.Top + 53 >= -10 And triangle12_3.Left - ctrl.Left <= 10 And triangle12_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        ' chiffre2h is paired with the piece's chiffre1b in row 1.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" : chiffrage() : chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 px above the anchor
                                        ' and disables it.
                                        triangle12_3.Top = ctrl.Top - 53 : triangle12_3.Left = ctrl.Left : triangle12_3.Enabled = False : trg3 = 1
                                    Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours are then checked at exact offsets. The one on the left needs its "d"
            ' key to give 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If triangle12_3.Left - 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage() : chiffre3d = chiffred : trd3 = 1
                                        Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The one on the right needs its "g" key to give 1 or 4. A match on either side sets
            ' trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" : couleur_triangle()
                                    If triangle12_3.Left + 30 = ctrl3.Left And triangle12_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : chiffrage() : chiffre3g = chiffreg : trd3 = 1
                                        Else : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rejection for the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                    triangle12_3.Enabled = True : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left : triangle12_3.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the above case. Row 1 pairs chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim calculseul3 = New calculseul : calculseul3.Show()

                If operation = 1 Then : calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 5 and chiffre1b = 3 give 5 - 3.
                    If chiffre2h > chiffre1b Then : calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b
                    Else : calculseul3.chiffre1.Text = chiffre1b : calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then : calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b
                    Else : calculseul3.chiffre1.Text = chiffre1b : calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then : calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b
                    Else : calculseul3.chiffre1.Text = chiffre1b : calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' Row 2 here reads chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then : calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then : calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g
                        Else : calculseul3.chiffre3.Text = chiffre1g : calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then : calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g
                        Else : calculseul3.chiffre3.Text = chiffre1g : calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then : calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g
                        Else : calculseul3.chiffre3.Text = chiffre1g : calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then : calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then : calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b
                        Else : calculseul3.chiffre5.Text = chiffre1b : calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then : calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b
                        Else : calculseul3.chiffre5.Text = chiffre1b : calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then : calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b
                        Else : calculseul3.chiffre5.Text = chiffre1b : calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Unpaired rows are blanked and their result boxes disabled, as in the other
                ' cases.
                If trd3 = 0 Then : calculseul3.chiffre3.Text = "/" : calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/" : calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then : calculseul3.chiffre5.Text = "/" : calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/" : calculseul3.resultat3.Enabled = False
                End If
                ' With neither extra row active, the total box is blanked and disabled.
                If trd3 = 0 And trh3 = 0 Then : calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Operand labels get the nombrechiffre prefix only for active rows.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x" : calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then : calculseul3.m3.Text = nombrechiffre & " x" : calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then : calculseul3.m5.Text = nombrechiffre & " x" : calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The placed-piece counter goes up once per successful drop, whichever of the three
        ' attempts matched, and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then : compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        End If

        ' No attempt matched, so the piece goes back to triangle12_2's position. Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then : triangle12_3.Top = triangle12_2.Top : triangle12_3.Left = triangle12_2.Left
        End If
    End Sub

End Class
