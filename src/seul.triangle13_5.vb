' Snaps the piece triangle13_5 when a mouse button is released over it. Placed even-numbered
' pieces are tried as anchors in three passes: 30 px right of the anchor, 30 px left of it, then
' 53 px above it. A later pass runs only while every earlier anchor flag is still 0, so at most
' one pass succeeds and at most one calculseul form opens per release. Each pass finds an anchor,
' checks exact-position neighbours, then rejects any overlap with a placed odd-numbered piece.
' Data moves through class fields: couleur1 and chiffre are set before couleur_triangle and
' chiffrage are called, and the outcomes are read from couleur and chiffred, chiffreg or chiffreh.
Imports System.Runtime.InteropServices
Imports System.Media
Imports Microsoft.VisualBasic.FileIO
Partial Public Class seul
    Inherits System.Windows.Forms.Form

''' <summary>
''' Runs on every release of triangle13_5. Every rejection moves the piece to triangle13_2's Top and
''' Left and leaves through Exit Sub. In that case no form opens and compteurtriangle does not
''' change. Only a release that finds an anchor and passes all later checks reaches the form
''' creation and the counter update at the end.
''' </summary>
Private Sub triangle13_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_5.MouseUpEvent
        ' There is one form variable per pass. Because the passes exclude each other, at most one
        ' of the three is assigned during a release and the others stay Nothing.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul

        ' A right-button release swaps in triangle13_6. The rest of the handler does not run, so
        ' triangle13_5 cannot snap from where it was released.
        If e.button = 2 Then
            triangle13_5.Visible = False
            triangle13_6.Visible = True
            ' BringToFront puts triangle13_6 at the top of its parent's z-order, so it is drawn
            ' over any pieces it overlaps.
            triangle13_6.BringToFront()
            Exit Sub
        End If
        ' Only a release with button value 1 clears _mouseDown. A release with any other value
        ' except 2 still runs the snapping below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are fields, so they keep their values between releases and must start at 0
        ' here. A stale trg1 = 1 would make the code below act as though pass 1 had found an
        ' anchor, and would skip passes 2 and 3. In each pass, trg is set by the anchor, trd by
        ' the side neighbour and trh by the +53 px neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed operands belonging to triangle13_5 itself. chiffre1g is paired with the
        ' anchor number in pass 1 and with the side neighbour in passes 2 and 3. chiffre1d is
        ' paired with the side neighbour in pass 1 and with the anchor in pass 2. chiffre1b is
        ' paired with every number read through an h key.
        chiffre1g = 9
        chiffre1d = 7
        chiffre1b = 4

        'collage sur triangle abc mais ab deja pris
        For a = 1 To 61
            ' With the outer loop this builds every name from triangle1_2 to triangle61_6 with an
            ' even suffix, 183 candidates in all. triangle13_5 has an odd suffix, so it is never
            ' one of these candidates, even after it has been disabled.
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Panel1.Controls is scanned in full for each candidate name, and only the control
                ' whose Name equals the built string is examined.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how this handler recognises a placed piece, since it
                        ' disables triangle13_5 itself when snapping. The Top filter accepts only
                        ' anchors whose top lies above socle1.Top minus triangle1_1.Height. For
                        ' example, with socle1.Top = 400 and a height of 50, an anchor at Top 349
                        ' qualifies and one at 350 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle13_4 gives the key coul13_4d. couleur_triangle is called
                            ' with couleur1 holding that key for every placed candidate, even one
                            ' far from the release point.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is a ±10 px window on both axes around the target spot
                            ' (ctrl.Top, ctrl.Left + 30). Example: an anchor at Top 100, Left 200
                            ' and a release at Top 107, Left 224 give differences 7 and -6. Both
                            ' are inside the window, so the piece snaps to Top 100, Left 230.
                            If triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10 And triangle13_5.Left - (ctrl.Left + 30) <= 10 And triangle13_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 is accepted here. Any other value with the
                                ' piece inside the window sends it home and ends the whole
                                ' handler, instead of trying the remaining anchors.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built from the same name and suffix as couleur1,
                                    ' so chiffrage is asked for the number on the side that was
                                    ' just colour-checked. That number is copied from chiffred
                                    ' into chiffre2d, which fills row 1 of the form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping makes the offsets exact, and the neighbour and
                                    ' overlap checks below depend on this because they compare
                                    ' positions with = rather than a window.
                                    triangle13_5.Top = ctrl.Top
                                    triangle13_5.Left = ctrl.Left + 30
                                    triangle13_5.Enabled = False
                                    ' trg1 = 1 gates the neighbour searches and the form for pass
                                    ' 1, and it stops passes 2 and 3 from running.
                                    trg1 = 1

                                Else
                                    ' This is a rejection inside the window. triangle13_2's
                                    ' position is the home that every reject path in this handler
                                    ' returns the piece to.
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        'collage sur la gauche
        If trg1 = 1 Then
            ' This looks for a side neighbour: a placed even-numbered piece at exactly this
            ' piece's Left + 30 and the same Top. It runs only after an anchor was found, because
            ' the exact comparison needs the snapped coordinates.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The neighbour is checked through its g key, the opposite suffix
                                ' to the d key used for the anchor.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' There is no tolerance here. With the piece snapped at Left 230,
                                ' Top 100, only a placed piece at exactly Left 260, Top 100
                                ' matches.
                                If triangle13_5.Left + 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 is required on this side. On a mismatch the
                                    ' piece goes home and is re-enabled, which undoes the Enabled
                                    ' = False from the snap, and no form opens.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g fills row 2 of the form. trd1 = 1 keeps that
                                        ' row active instead of showing "/".
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        triangle13_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If

        'collage sur le haut
        If trg1 = 1 Then
            ' This checks for a placed even piece at the same Left whose Top equals this piece's
            ' Top + 53. For example, a piece snapped at Top 100 needs a neighbour at exactly Top
            ' 153.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()

                                If triangle13_5.Top + 53 = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then
                                    ' couleur 1 or 4 is accepted here. Across all sides of this
                                    ' handler the value 4 is accepted everywhere, while 1, 2 and 3
                                    ' each fit one side only.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three passes and fills row 3
                                        ' whenever the matching trh flag is 1.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        triangle13_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'c'est bon
        For h = 1 To 61
            ' This is the overlap guard. It scans the odd suffixes 1, 3 and 5, from triangle1_1 to
            ' triangle61_5. If a placed one sits at exactly this piece's Top and Left, the
            ' placement is undone even when every side matched. The name test excludes
            ' triangle13_5, which is itself disabled at that spot after a snap.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False And triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then
                            ' Exit Sub here skips the form and the counter, even though trg1 may
                            ' already be 1.
                            triangle13_5.Enabled = True
                            triangle13_5.Top = triangle13_2.Top
                            triangle13_5.Left = triangle13_2.Left
                            triangle13_5.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next


        ' This is reached with trg1 = 1 only when the anchor, both neighbour checks and the
        ' overlap guard all passed. Each time a form opens, Timer2 is started and valide is set to
        ' "1".
        If trg1 = 1 Then
            calculseul1 = New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            'identification des operations
            If operation = 1 Then
                ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
                ' ":". Any other value leaves the operands and sign of row 1 as the new form has
                ' them, but the form still opens.
                calculseul1.chiffre1.Text = CStr(chiffre2d)
                calculseul1.chiffre2.Text = CStr(chiffre1g)
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. For example, chiffre2d = 3 with
                ' chiffre1g = 9 shows 9 - 3. On a tie the Else branch runs, which gives the same
                ' digits.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = CStr(chiffre2d)
                    calculseul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul1.chiffre1.Text = CStr(chiffre1g)
                    calculseul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance. For example,
                ' Rnd = 0.7 gives 2.4, so mul = 2 and chiffre1g comes first.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = CStr(chiffre2d)
                    calculseul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul1.chiffre1.Text = CStr(chiffre1g)
                    calculseul1.chiffre2.Text = CStr(chiffre2d)
                End If

                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same larger-first order as subtraction. For example, 4 and 9
                ' show 9 : 4.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = CStr(chiffre2d)
                    calculseul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul1.chiffre1.Text = CStr(chiffre1g)
                    calculseul1.chiffre2.Text = CStr(chiffre2d)
                End If


                calculseul1.signe1.Text = ":"
            End If
            'identification des operations
            If trd1 = 1 Then
                ' Row 2 follows the row 1 rules with the side neighbour's chiffre3g against
                ' chiffre1d. It is filled only when a side neighbour was accepted.
                If operation = 1 Then
                    calculseul1.chiffre3.Text = CStr(chiffre3g)
                    calculseul1.chiffre4.Text = CStr(chiffre1d)
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = CStr(chiffre3g)
                        calculseul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre3.Text = CStr(chiffre1d)
                        calculseul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = CStr(chiffre3g)
                        calculseul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre3.Text = CStr(chiffre1d)
                        calculseul1.chiffre4.Text = CStr(chiffre3g)
                    End If

                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = CStr(chiffre3g)
                        calculseul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre3.Text = CStr(chiffre1d)
                        calculseul1.chiffre4.Text = CStr(chiffre3g)
                    End If


                    calculseul1.signe2.Text = ":"
                End If

            End If
            If trh1 = 1 Then
                ' Row 3 pairs chiffre4h with chiffre1b under the same ordering and random-order
                ' rules.
                If operation = 1 Then
                    calculseul1.chiffre5.Text = CStr(chiffre4h)
                    calculseul1.chiffre6.Text = CStr(chiffre1b)
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calculseul1.chiffre5.Text = CStr(chiffre1b)
                        calculseul1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calculseul1.chiffre5.Text = CStr(chiffre1b)
                        calculseul1.chiffre6.Text = CStr(chiffre4h)
                    End If

                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calculseul1.chiffre5.Text = CStr(chiffre1b)
                        calculseul1.chiffre6.Text = CStr(chiffre4h)
                    End If


                    calculseul1.signe3.Text = ":"
                End If
            End If

            'rien mis en triangle d
            If trd1 = 0 Then

                ' Without a side neighbour, row 2 shows "/" and its answer box resultat2 is
                ' disabled, so it cannot take input.
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False


            End If
            'rien mis en triangle h
            If trh1 = 0 Then
                ' Without a neighbour at Top + 53, row 3 is blanked with "/" and resultat3 is
                ' disabled in the same way.
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both extra rows are missing. A lone row-1
            ' operation therefore has no total, while one extra row is enough to keep the total
            ' enabled.
            If trd1 = 0 And trh1 = 0 Then

                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            'identification des operations terminees
            'gestion du calcul multiplication
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled row gets a prefix of nombrechiffre
                ' followed by " x". For example, nombrechiffre = 3 shows "3 x". Rows showing "/"
                ' get no prefix.
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"

                End If
                'gestion du calcul multiplication terminée
            End If
        End If
        'pansement
        If trg1 = 0 Then

            'collage sur triangle abc mais ab deja pris
            For a = 1 To 61
                ' Pass 2 runs only when pass 1 found no anchor and did not exit. It mirrors pass
                ' 1: the target spot is 30 px left of the anchor, and the anchor is read through
                ' its g key.
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is ±10 px around (ctrl.Top, ctrl.Left - 30). For
                                ' example, an anchor at Left 200 accepts release Lefts from 160 to
                                ' 180 and snaps the piece to 170.
                                If triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10 And triangle13_5.Left - (ctrl.Left - 30) <= 10 And triangle13_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' couleur 2 or 4 is needed for this side. Any other value
                                    ' inside the window sends the piece home and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g fills row 1 of the pass-2 form against
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle13_5.Top = ctrl.Top
                                        triangle13_5.Left = ctrl.Left - 30
                                        triangle13_5.Enabled = False
                                        trg2 = 1
                                        ' Of the three passes, only pass 2 sets gauche.
                                        gauche = 1
                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            'collage sur la gauche
            If trg2 = 1 Then
                ' The pass-2 side neighbour sits exactly 30 px to the left of the snapped piece at
                ' the same Top, and it is read through its d key.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' For example, with the piece snapped at Left 170, Top 100,
                                    ' only a placed piece at exactly Left 140, Top 100 matches.
                                    If triangle13_5.Left - 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                        ' couleur 3 or 4 is required. A mismatch re-enables the
                                        ' piece, sends it home and ends the handler.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'collage sur le haut
            If trg2 = 1 Then
                ' This is the same +53 px neighbour check as in pass 1. It sets trh2 and writes
                ' the shared chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle13_5.Top + 53 = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'c'est bon
            For h = 1 To 61
                ' This overlap guard repeats the pass-1 rule. A placed odd-numbered piece at
                ' exactly this position cancels the snap before any form opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then
                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    triangle13_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                ' This form is reached only after a pass-2 anchor with no rejection. Row 1 pairs
                ' chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs
                ' chiffre4h with chiffre1b.
                calculseul2 = New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'identification des operations
                If operation = 1 Then
                    calculseul2.chiffre1.Text = CStr(chiffre2g)
                    calculseul2.chiffre2.Text = CStr(chiffre1d)
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger-first order applies as in pass 1. For example, chiffre2g = 8 and
                    ' chiffre1d = 7 show 8 - 7.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = CStr(chiffre2g)
                        calculseul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul2.chiffre1.Text = CStr(chiffre1d)
                        calculseul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = CStr(chiffre2g)
                        calculseul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul2.chiffre1.Text = CStr(chiffre1d)
                        calculseul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = CStr(chiffre2g)
                        calculseul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul2.chiffre1.Text = CStr(chiffre1d)
                        calculseul2.chiffre2.Text = CStr(chiffre2g)
                    End If


                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = CStr(chiffre3d)
                        calculseul2.chiffre4.Text = CStr(chiffre1g)
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row 2 compares the neighbour's chiffre3d with chiffre1g, the reverse
                        ' pairing of pass 1's row 2.
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = CStr(chiffre3d)
                            calculseul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul2.chiffre3.Text = CStr(chiffre1g)
                            calculseul2.chiffre4.Text = CStr(chiffre3d)
                        End If

                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre3.Text = CStr(chiffre3d)
                            calculseul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul2.chiffre3.Text = CStr(chiffre1g)
                            calculseul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = CStr(chiffre3d)
                            calculseul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul2.chiffre3.Text = CStr(chiffre1g)
                            calculseul2.chiffre4.Text = CStr(chiffre3d)
                        End If


                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = CStr(chiffre4h)
                        calculseul2.chiffre6.Text = CStr(chiffre1b)
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = CStr(chiffre4h)
                            calculseul2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul2.chiffre5.Text = CStr(chiffre1b)
                            calculseul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = CStr(chiffre4h)
                            calculseul2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul2.chiffre5.Text = CStr(chiffre1b)
                            calculseul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = CStr(chiffre4h)
                            calculseul2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul2.chiffre5.Text = CStr(chiffre1b)
                            calculseul2.chiffre6.Text = CStr(chiffre4h)
                        End If


                        calculseul2.signe3.Text = ":"
                    End If
                End If

                'rien mis en triangle d
                If trd2 = 0 Then

                    ' The "/" placeholders and disabled answer boxes follow the same rule as in
                    ' pass 1.
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False


                End If
                'rien mis en triangle h
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False

                End If
                ' The total is disabled only when neither extra row was filled.
                If trd2 = 0 And trh2 = 0 Then

                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                'identification des operations terminees
                'gestion du calcul multiplication
                If chiffremultiple = 1 Then
                    ' The multiplication prefixes are set for row 1 always and for rows 2 and 3
                    ' only when their flags are 1.
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"

                    End If
                    'gestion du calcul multiplication terminée
                End If
            End If
        End If

        If trg1 = 0 And trg2 = 0 Then

            'collage sur triangle abc mais ab deja pris
            For a = 1 To 61
                ' Pass 3 runs only when neither earlier pass found an anchor. It places the piece
                ' 53 px above the anchor, with Top = ctrl.Top - 53 and the same Left, and reads
                ' the anchor through its h key.
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Adding 53 centres the ±10 window on ctrl.Top - 53. For example,
                                ' an anchor at Top 200 accepts release Tops from 137 to 157. A
                                ' release at Top 150 gives 150 - 200 + 53 = 3, which is inside,
                                ' and the piece snaps to 147.
                                If triangle13_5.Top - ctrl.Top + 53 <= 10 And triangle13_5.Top - ctrl.Top + 53 >= -10 And triangle13_5.Left - ctrl.Left <= 10 And triangle13_5.Left - ctrl.Left >= -10 Then
                                    ' couleur 1 or 4 is accepted for this anchor. Any other value
                                    ' inside the window sends the piece home and ends the handler.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h fills row 1 of the pass-3 form against
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle13_5.Top = ctrl.Top - 53

                                        triangle13_5.Left = ctrl.Left
                                        triangle13_5.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next


            'collage sur la gauche
            If trg3 = 1 Then
                ' This is the left-side neighbour for pass 3: exactly 30 px to the left at the
                ' same Top, read through its d key, and it sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' For example, a piece snapped at Left 200, Top 147 matches
                                    ' only a placed piece at exactly Left 170, Top 147.
                                    If triangle13_5.Left - 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'collage sur la triangle3gauche
            If trg3 = 1 Then
                ' This checks the opposite side, exactly 30 px to the right, through the g key.
                ' Both side checks of pass 3 set the same trd3 flag.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle13_5.Left + 30 = ctrl3.Left And triangle13_5.Top = ctrl3.Top Then
                                        ' couleur 2 or 4 is required here. A mismatch re-enables
                                        ' the piece, returns it home and ends the handler.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'c'est bon
            For h = 1 To 61
                ' The overlap guard runs once more. An exact overlap with a placed odd-numbered
                ' piece cancels the pass-3 placement.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then
                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    triangle13_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul à 3 chiffre
            If trg3 = 1 Then
                ' This form is reached only after a pass-3 anchor with no rejection. Row 1 pairs
                ' chiffre2h with chiffre1b.
                calculseul3 = New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'identification des operations
                If operation = 1 Then
                    calculseul3.chiffre1.Text = CStr(chiffre2h)
                    calculseul3.chiffre2.Text = CStr(chiffre1b)
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = CStr(chiffre2h)
                        calculseul3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calculseul3.chiffre1.Text = CStr(chiffre1b)
                        calculseul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calculseul3.chiffre1.Text = CStr(chiffre2h)
                        calculseul3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calculseul3.chiffre1.Text = CStr(chiffre1b)
                        calculseul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = CStr(chiffre2h)
                        calculseul3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calculseul3.chiffre1.Text = CStr(chiffre1b)
                        calculseul3.chiffre2.Text = CStr(chiffre2h)
                    End If


                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with chiffre1g under the same ordering rules as the other
                ' passes.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = CStr(chiffre3d)
                        calculseul3.chiffre4.Text = CStr(chiffre1g)
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = CStr(chiffre3d)
                            calculseul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul3.chiffre3.Text = CStr(chiffre1g)
                            calculseul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calculseul3.chiffre3.Text = CStr(chiffre3d)
                            calculseul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul3.chiffre3.Text = CStr(chiffre1g)
                            calculseul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = CStr(chiffre3d)
                            calculseul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul3.chiffre3.Text = CStr(chiffre1g)
                            calculseul3.chiffre4.Text = CStr(chiffre3d)
                        End If


                        calculseul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs chiffre4h with chiffre1b as in the other passes.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = CStr(chiffre4h)
                        calculseul3.chiffre6.Text = CStr(chiffre1b)
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = CStr(chiffre4h)
                            calculseul3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul3.chiffre5.Text = CStr(chiffre1b)
                            calculseul3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calculseul3.chiffre5.Text = CStr(chiffre4h)
                            calculseul3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul3.chiffre5.Text = CStr(chiffre1b)
                            calculseul3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = CStr(chiffre4h)
                            calculseul3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul3.chiffre5.Text = CStr(chiffre1b)
                            calculseul3.chiffre6.Text = CStr(chiffre4h)
                        End If


                        calculseul3.signe3.Text = ":"
                    End If
                End If
                'rien mis en triangle d
                If trd3 = 0 Then

                    ' A missing side neighbour blanks row 2 with "/" and disables resultat2.
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False


                End If
                'rien mis en triangle h
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False

                End If
                ' The total is disabled only when both extra rows are blank.
                If trd3 = 0 And trh3 = 0 Then

                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False

                End If
                'identification des operations terminees
                'gestion du calcul multiplication
                If chiffremultiple = 1 Then
                    ' The prefix is nombrechiffre followed by " x" on row 1, and on rows 2 and 3
                    ' when their flags are 1.
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then

                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"

                    End If
                    'gestion du calcul multiplication terminée
                End If
            End If
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts releases that produced an anchor in any pass, and the
            ' compteur label shows its value. Rejected releases left earlier through Exit Sub and
            ' are not counted.
            compteurtriangle += 1
            compteur.Text = CStr(compteurtriangle)
        End If
        'pas de collage
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' When no pass found an anchor, the piece returns to triangle13_2's position. Enabled
            ' is not changed here and no form opens.
            triangle13_5.Top = triangle13_2.Top
            triangle13_5.Left = triangle13_2.Left


        End If

    End Sub

  End Class
