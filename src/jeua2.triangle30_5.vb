' Handles the release of the draggable picture triangle30_5 on Panel1. A right-button release
' swaps it for triangle30_6. Any other release tries to snap it next to a piece already locked in
' place, then opens a calculseul form holding arithmetic pairs built from the numbers on the
' touching edges. Three placement modes are tried in turn: 30 pixels right of a placed piece, 30
' pixels left of one, and 53 pixels above one. Each later mode runs only when the earlier ones set
' no trg flag. The modes share form fields: couleur_triangle() is fed through couleur1 and answers
' in couleur, and chiffrage() is fed through chiffre and answers in chiffred, chiffreg or
' chiffreh. Any rejection puts the piece back on triangle30_2's position and leaves the handler
' early.
Imports System.Math
Imports System.Runtime.InteropServices
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flow: reset the flags, try the right-of-anchor mode (trg1), else the left-of-anchor mode
    ''' (trg2), else the above-anchor mode (trg3). Each mode then looks for a far-side neighbour and
    ''' a lower neighbour, refuses an exact overlap with an odd-numbered placed piece, and fills a
    ''' calculseul form. Every Exit Sub below returns before the counter update at the end, so a
    ''' rejected drop is never counted.
    ''' </summary>
    Private Sub triangle30_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_5.MouseUpEvent
        ' Button value 2 swaps in triangle30_6 wherever that control already sits, with no
        ' placement check. BringToFront keeps it above overlapping pictures.
        If e.button = 2 Then
            triangle30_5.Visible = False
            triangle30_6.Visible = True
            triangle30_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release ends the drag; the placement checks below run for any button but the
        ' right one.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are form fields that outlive this call, so they must be cleared on every
        ' release; otherwise a 1 left from an earlier drop would open a form row or block a mode
        ' below. trg1, trg2 and trg3 mark which anchor mode succeeded, while the trd and trh flags
        ' of the same number mark a found side or lower neighbour for that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three operands, fixed for triangle30_5; each is paired with the value
        ' read from the neighbour touching the matching edge, e.g. chiffre1g with chiffre2d in the
        ' first mode's row 1.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1b = 9
        ' First mode: rebuild every even-numbered name from triangle1_2 to triangle61_6 and
        ' compare it with each control of Panel1, so a name with no matching control is simply
        ' skipped. The loop keeps running after a snap, so anchors near the new position are still
        ' tested.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece already locked in place (this handler disables
                        ' triangle30_5 itself when it snaps). Only pieces whose Top is above
                        ' socle1.Top minus one triangle1_1 height can serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 yields "coul12_4d". The name must be stored in couleur1
                            ' before couleur_triangle() runs, and couleur is only tested
                            ' afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 pixels on both axes around (ctrl.Left + 30,
                            ' ctrl.Top). Example: anchor at Left 100, Top 200 and a release at
                            ' Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 = −5, both in
                            ' range, so the piece snaps to Left 130, Top 200.
                            If (triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10 And triangle30_5.Left - (ctrl.Left + 30) <= 10 And triangle30_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 accepts this join. Any other value for an
                                ' anchor inside the window rejects the drop outright, even if a
                                ' later anchor in the loop would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage() is given the same coul…d name and its answer is
                                    ' read back from chiffred; it becomes the anchor's operand in
                                    ' the first form's row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact coordinates are set because the neighbour and overlap
                                    ' checks below compare with = and no tolerance. Enabled =
                                    ' False then locks the piece as placed.
                                    triangle30_5.Top = ctrl.Top
                                    triangle30_5.Left = ctrl.Left + 30
                                    triangle30_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection: the piece jumps back to triangle30_2's spot and
                                    ' the handler ends, so no form opens and the counter is
                                    ' unchanged.
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second step of the first mode: a placed even-numbered piece exactly 30 pixels right of
        ' the snapped position, on the same Top, is the neighbour on the side away from the
        ' anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is checked through its coul…g name, the opposite
                                ' suffix from the one used for the anchor.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle30_5.Left + 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then
                                    ' Couleur 1 or 4 accepts the neighbour; chiffreg becomes
                                    ' chiffre3g for the second form row, and trd1 records that
                                    ' this row exists.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here must also re-enable the piece, since it
                                        ' was disabled when it snapped. Otherwise it would stay
                                        ' disabled and count as a placed piece in later searches.
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third step: a placed even-numbered piece exactly 53 pixels lower at the same Left is the
        ' lower neighbour. It is checked through its coul…h name, couleur 2 or 4 accepts it, and
        ' chiffreh supplies chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Equality on both axes is required, so only a piece already
                                ' snapped onto the same 30 by 53 pixel spacing counts.
                                If triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'verifier si une triangle1 manque et non recouvert par un activé

        For h = 1 To 61
            ' Overlap guard, run even when the first mode found no anchor: an odd-numbered piece
            ' (suffix 1, 3 or 5) placed at exactly the same Top and Left blocks the drop. When
            ' trg1 is 0 this compares the unsnapped release point, so only a pixel-exact match
            ' triggers.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle30_5 is itself odd-numbered and disabled after a snap, so
                            ' its own name has to be excluded or it would always collide with
                            ' itself.
                            If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                triangle30_5.Enabled = True
                                triangle30_5.Top = triangle30_2.Top
                                triangle30_5.Left = triangle30_2.Left
                                triangle30_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'dimension des triangles et lancement calcul rouge
        If trg1 = 1 Then
            ' First mode succeeded, so a new calculseul form is shown and filled. Row 1 pairs the
            ' anchor's chiffre2d with chiffre1g. operation picks the sign: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division. Any other value leaves the row's fields
            ' untouched.
            Dim calcul1 As New calculseul
            calcul1.Show()
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger number is written first; e.g. chiffre2d
                ' = 3 and chiffre1g = 1 give "3 - 1". On a tie the Else branch puts chiffre1g
                ' first, which reads the same.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Randomize reseeds from the system timer, and 2 *
                ' Rnd() lies in [0, 2), so Int(… + 1) is 1 or 2 with equal chance and decides
                ' which operand goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Rows 2 and 3 follow the same sign and ordering rules, pairing chiffre3g with
            ' chiffre1d and chiffre4h with chiffre1b. Each is filled only when its neighbour flag
            ' is 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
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
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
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
            ' A missing side neighbour turns row 2 into "/" placeholders and disables resultat2,
            ' so only existing rows can be answered.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            ' Same for row 3 when no lower neighbour was found.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m fields of row 1, and of rows 2 and 3 when present,
            ' receive nombrechiffre followed by " x".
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


        '------------------------------------------------------------------
        If trg1 = 0 Then
            ' Second mode, tried only when the first set no trg1: the same name search, but the
            ' drop must lie near 30 pixels left of a placed piece above the socle line. The anchor
            ' is checked through its coul…g name.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and a release at Left 165,
                                ' Top 108 give 165 − 170 = −5 and 8, both in range, so the piece
                                ' snaps to Left 170, Top 100.
                                If (triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10 And triangle30_5.Left - (ctrl.Left - 30) <= 10 And triangle30_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Couleur 1 or 4 is required for this anchor. Acceptance
                                    ' stores chiffreg in chiffre2g, locks the piece, and sets trg2
                                    ' and gauche to 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_5.Top = ctrl.Top
                                        triangle30_5.Left = ctrl.Left - 30
                                        triangle30_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The far-side neighbour is now exactly 30 pixels to the left. Its coul…d name must
            ' give couleur 3 or 4, and chiffred becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The anchor sits at Left + 30 after the snap, so this test at
                                    ' Left − 30 never matches the anchor itself.
                                    If triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check matches the first mode's: exactly 53 pixels down, couleur
            ' 2 or 4, filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard repeated because the piece may have moved when it snapped in this
            ' mode; the same exact-position rule applies.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'dimension des triangles
            If trg2 = 1 Then
                ' Calculation form for the second mode. Row 1 pairs chiffre2g with chiffre1d, row
                ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, with
                ' the same sign and ordering rules as the first form.
                Dim calcul2 As New calculseul
                calcul2.Show()

                ' Example for subtraction: chiffre2g = 2 and chiffre1d = 4 fail the > test, so the
                ' row reads "4 - 2".
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Absent rows get "/" placeholders and disabled result boxes, exactly as in the
                ' first form.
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
        '-------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Third mode, reached only when neither side mode set a flag: the drop must lie near
            ' 53 pixels above a placed piece at the same Left. The anchor is checked through its
            ' coul…h name.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to Top − ctrl.Top measures the offset from ctrl.Top −
                                ' 53. Example: anchor at Top 300, Left 80 and a release at Top
                                ' 240, Left 85 give 240 − 300 + 53 = −7 and 5, so the piece snaps
                                ' to Top 247, Left 80.
                                If (triangle30_5.Top - ctrl.Top + 53 <= 10 And triangle30_5.Top - ctrl.Top + 53 >= -10 And triangle30_5.Left - ctrl.Left <= 10 And triangle30_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Couleur 2 or 4 accepted: chiffreh was stored in
                                        ' chiffre2h, which row 1 of the third form pairs with
                                        ' chiffre1b; the piece is locked directly above the
                                        ' anchor.
                                        triangle30_5.Top = ctrl.Top - 53
                                        triangle30_5.Left = ctrl.Left
                                        triangle30_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this mode both side neighbours are looked for. First comes one exactly 30 pixels
            ' left, through its coul…d name, with couleur 3 or 4 filling chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Next comes one exactly 30 pixels right, through its coul…g name, with couleur 1 or 4
            ' filling chiffre3g. Either match sets trd3, and a colour mismatch on either side
            ' rejects the drop.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle30_5.Left + 30 = ctrl3.Left And triangle30_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard again, now against the position snapped above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'dimension des triangles

            If trg3 = 1 Then
                ' Third calculation form. Row 1 pairs chiffre2h with chiffre1b and row 2 pairs
                ' chiffre3d with chiffre1g, under the same sign and ordering rules. Row 3 is
                ' filled only when trh3 is 1.
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Row 2 is written only when trd3 was set by either side neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Placeholders and disabled result boxes for absent rows, as in the other two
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
        ' At most one of trg1, trg2 and trg3 can be 1 here, since each later mode runs only when
        ' the earlier flags are 0. A completed placement raises compteurtriangle by one and shows
        ' it in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor matched in any window, so the piece returns to triangle30_2's position. It was
        ' never disabled on this path, so it needs no re-enable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_5.Top = triangle30_2.Top
            triangle30_5.Left = triangle30_2.Left
        End If
    End Sub
End Class
