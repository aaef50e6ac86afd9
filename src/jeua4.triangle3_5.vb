' Handles the mouse release on the draggable triangle piece triangle3_5 inside Panel1. It tries to
' snap the piece next to a piece already placed, checks the edge colors of that anchor and of any
' pieces that now touch it, and opens a calculseul form listing the number pairs to work out.
' Three anchor searches run in a fixed order: to the right of a placed piece, then to its left,
' then above it. A later search runs only if the earlier ones found nothing. couleur_triangle and
' chiffrage are driven through shared fields: a key such as "coul12_4d" goes into couleur1 or
' chiffre before the call, and couleur, chiffred, chiffreg or chiffreh are read afterward.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle3_5. The flags trg, trd and trh with suffixes 1 to
    ''' 3 record which anchor search matched and which extra neighbors were found in this call. The
    ''' chiffre fields carry the numbers that end up in the calculation form.
    ''' </summary>
    Private Sub triangle3_5_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle3_5.MouseUpEvent
        ' Button 2 swaps the visible piece for triangle3_6. The handler leaves here, so the snap
        ' search below does not run.
        If e.button = 2 Then
            triangle3_5.Visible = False
            triangle3_6.Visible = True
            ' BringToFront puts triangle3_6 on top of the other controls in the panel, so the
            ' swapped piece is visible and receives the next mouse events.
            triangle3_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any button other than 2 still
        ' goes through the whole snap search below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on each release, so results from an earlier drop can neither
        ' open a form nor raise the counter. Suffix 1 belongs to the right-of search, 2 to the
        ' left-of search and 3 to the above search.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's own edges. chiffre1g is paired with whatever
        ' touches its left side and chiffre1d with whatever touches its right side. chiffre1b is
        ' paired with a placed piece lying 53 px lower at the same Left.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1b = 7
        ' Right-of anchor search. Names triangle1_2 through triangle61_6 with an even suffix are
        ' built one by one, and each is matched against every control in Panel1. Only a disabled
        ' (placed) piece whose Top is above socle1.Top minus one piece height can act as an
        ' anchor; the later neighbor lookups do not apply that height limit.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The trailing letter chooses which
                            ' side of the found piece is looked up, here the side facing right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 px around the slot 30 px right of the anchor,
                            ' at the anchor's Top. Example: anchor at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give differences 7 and -5, so the piece snaps
                            ' to Left 130, Top 200.
                            If triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 And triangle3_5.Left - (ctrl.Left + 30) <= 10 And triangle3_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts colors 2 and 4. Every side check in this
                                ' handler also accepts 4.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The number is stored in chiffre2d right away because the
                                    ' form is filled only after all later lookups, and each of
                                    ' them calls chiffrage again.
                                    chiffre2d = chiffred
                                    triangle3_5.Top = ctrl.Top
                                    triangle3_5.Left = ctrl.Left + 30
                                    ' Enabled = False is the same mark the searches use to
                                    ' recognise placed pieces. The loop keeps running, so another
                                    ' anchor in range would be tested against the position just
                                    ' set.
                                    triangle3_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a color mismatch the piece returns to triangle3_2's
                                    ' position and the handler ends with no form and no count.
                                    ' Unlike the neighbor rejections below, Enabled is left as it
                                    ' is.
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbor lookup. After the snap the piece sits exactly 30 px from its anchor, so
        ' exact equality is used instead of a window. A placed piece 30 px to the right has its
        ' left-facing "g" side checked.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_5.Left + 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                    ' The left-facing side accepts colors 1 and 4. Its number goes
                                    ' to chiffre3g and is later paired with chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: position goes back to
                                        ' triangle3_2 and Enabled is restored so the piece can be
                                        ' dragged again. The exit also skips the counter even
                                        ' though trg1 is already 1.
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        triangle3_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower-neighbor lookup. A placed piece exactly 53 px lower at the same Left supplies the
        ' number of its "h" side, accepted for colors 3 and 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_5.Top + 53 = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        triangle3_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd suffixes 1, 3 and 5. If another placed piece sits at exactly
        ' the same Top and Left, the drop is refused and the piece returns. The name test is
        ' needed because triangle3_5 itself has an odd suffix and is disabled once snapped. This
        ' check runs even when trg1 is 0, and it comes before the form is built, so a refused drop
        ' shows nothing.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                triangle3_5.Enabled = True
                                triangle3_5.Top = triangle3_2.Top
                                triangle3_5.Left = triangle3_2.Left
                                triangle3_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Each accepted drop creates a new calculseul form, and Show is called before its
            ' fields are filled. Row chiffre1/chiffre2 holds the anchor pair, row
            ' chiffre3/chiffre4 the side-neighbor pair and row chiffre5/chiffre6 the lower pair.
            Dim calculdroite As New calculseul
            calculdroite.Show()
            ' operation chooses how each row is shown. 1 is addition in fixed order, 2 is
            ' subtraction with the larger value first, 3 is multiplication in random order and 4
            ' is division with the larger value first.
            If operation = 1 Then
                calculdroite.chiffre1.Text = chiffre2d
                calculdroite.chiffre2.Text = chiffre1g
                calculdroite.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The > test puts the larger value on the left. Example: with chiffre2d = 3 and
                ' chiffre1g = 6 the test fails, so the row reads 6 - 3.
                If chiffre2d > chiffre1g Then
                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g
                Else
                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d
                End If
                calculdroite.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd gives a value in [0,1), so 2 * Rnd() + 1 lies in [1,3), and Int turns it
                ' into 1 or 2 with equal chance. A 1 keeps the anchor's number first and a 2 swaps
                ' the operands. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g
                Else
                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d
                End If
                calculdroite.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g
                Else
                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d
                End If
                calculdroite.signe1.Text = ":"
            End If
            ' The second row is filled only when a right neighbor matched. It pairs that
            ' neighbor's chiffre3g with this piece's chiffre1d, using the same four operation
            ' rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculdroite.chiffre3.Text = chiffre3g
                    calculdroite.chiffre4.Text = chiffre1d
                    calculdroite.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d
                    Else
                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g
                    End If
                    calculdroite.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d
                    Else
                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g
                    End If
                    calculdroite.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d
                    Else
                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g
                    End If
                    calculdroite.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when a lower neighbor matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdroite.chiffre5.Text = chiffre4h
                    calculdroite.chiffre6.Text = chiffre1b
                    calculdroite.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b
                    Else
                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h
                    End If
                    calculdroite.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b
                    Else
                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h
                    End If
                    calculdroite.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b
                    Else
                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h
                    End If
                    calculdroite.signe3.Text = ":"
                End If
            End If
            ' Rows whose neighbor was not found show "/" and have their answer box disabled, so no
            ' answer can be typed there.
            If trd1 = 0 Then
                calculdroite.chiffre3.Text = "/"
                calculdroite.chiffre4.Text = "/"
                calculdroite.resultat2.Text = "/"
                calculdroite.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculdroite.chiffre5.Text = "/"
                calculdroite.chiffre6.Text = "/"
                calculdroite.resultat3.Text = "/"
                calculdroite.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are unused. An exercise with
            ' just the anchor row therefore has no total to fill in.
            If trd1 = 0 And trh1 = 0 Then
                calculdroite.total.Text = "/"
                calculdroite.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' its m labels; for example, a nombrechiffre of 3 shows "3 x". The first row always
            ' gets them, and rows two and three only if their neighbor matched.
            If chiffremultiple = 1 Then
                calculdroite.m1.Text = nombrechiffre & " x"
                calculdroite.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdroite.m3.Text = nombrechiffre & " x"
                    calculdroite.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculdroite.m5.Text = nombrechiffre & " x"
                    calculdroite.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' Left-of anchor search, reached only when the right-of search found nothing. It mirrors
        ' the first search, using the slot 30 px left of the anchor and the anchor's right-facing
        ' "g" key. Example: an anchor at Left 100 gives a slot at 70, and a drop at Left 62 gives
        ' a difference of -8, so the piece snaps to 70.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 And triangle3_5.Left - (ctrl.Left - 30) <= 10 And triangle3_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's "g" side accepts colors 1 and 4. Its number
                                    ' goes to chiffre2g and is paired with this piece's chiffre1d
                                    ' in the form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_5.Top = ctrl.Top
                                        triangle3_5.Left = ctrl.Left - 30
                                        triangle3_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-of snap.
                                        gauche = 1
                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbor lookup. A placed piece exactly 30 px to the left has its "d" side
            ' checked for colors 2 or 4. Its number goes to chiffre3d and is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_5.Left - 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbor lookup is the same as in the first search. It writes the shared
            ' chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle3_5.Top + 53 = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap refusal as above. It runs after the left-of search even when no
            ' anchor was found.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    triangle3_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form uses the left-of pairings: chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b. The sign rules are the same as in the
            ' right-of form.
            If trg2 = 1 Then
                Dim calculgauche As New calculseul
                calculgauche.Show()
                If operation = 1 Then
                    calculgauche.chiffre1.Text = chiffre2g
                    calculgauche.chiffre2.Text = chiffre1d
                    calculgauche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre5.Text = chiffre4h
                        calculgauche.chiffre6.Text = chiffre1b
                        calculgauche.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculgauche.chiffre5.Text = chiffre4h
                            calculgauche.chiffre6.Text = chiffre1b
                        Else
                            calculgauche.chiffre5.Text = chiffre1b
                            calculgauche.chiffre6.Text = chiffre4h
                        End If
                        calculgauche.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre5.Text = chiffre4h
                            calculgauche.chiffre6.Text = chiffre1b
                        Else
                            calculgauche.chiffre5.Text = chiffre1b
                            calculgauche.chiffre6.Text = chiffre4h
                        End If
                        calculgauche.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculgauche.chiffre5.Text = chiffre4h
                            calculgauche.chiffre6.Text = chiffre1b
                        Else
                            calculgauche.chiffre5.Text = chiffre1b
                            calculgauche.chiffre6.Text = chiffre4h
                        End If
                        calculgauche.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"
                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If
                ' The multiplier prefix follows the same per-row rule as in the right-of form,
                ' keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' Above-anchor search, reached only when both side searches failed. The expression Top -
        ' ctrl.Top + 53 is zero when the piece sits exactly 53 px above the anchor. Example: an
        ' anchor at Top 300 and a drop at Top 250 give 3, inside the window, so the piece snaps to
        ' Top 247 at the anchor's Left (also within ±10).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_5.Top - ctrl.Top + 53 <= 10 And triangle3_5.Top - ctrl.Top + 53 >= -10 And triangle3_5.Left - ctrl.Left <= 10 And triangle3_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" side accepts colors 3 and 4. Its number
                                    ' goes to chiffre2h and is paired with this piece's chiffre1b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle3_5.Top = ctrl.Top - 53
                                        triangle3_5.Left = ctrl.Left
                                        triangle3_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbor lookup for the raised position: a placed piece 30 px to the left is
            ' checked on its "d" side, and a match sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_5.Left - 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-neighbor lookup for the raised position: a placed piece 30 px to the right is
            ' checked on its "g" side. A match stores chiffre3g and sets the same flag trd3 as the
            ' left-neighbor lookup.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_5.Left + 30 = ctrl3.Left And triangle3_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap refusal, run after the above search.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    triangle3_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form pairs chiffre2h with chiffre1b in the first row. The second row pairs
            ' chiffre3d with chiffre1g, and the third row is filled only when trh3 is 1.
            If trg3 = 1 Then
                Dim calculhaut As New calculseul
                calculhaut.Show()
                If operation = 1 Then
                    calculhaut.chiffre1.Text = chiffre2h
                    calculhaut.chiffre2.Text = chiffre1b
                    calculhaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b
                    Else
                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h
                    End If
                    calculhaut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b
                    Else
                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h
                    End If
                    calculhaut.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b
                    Else
                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h
                    End If
                    calculhaut.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre3.Text = chiffre3d
                        calculhaut.chiffre4.Text = chiffre1g
                        calculhaut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g
                        Else
                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d
                        End If
                        calculhaut.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre5.Text = chiffre4h
                        calculhaut.chiffre6.Text = chiffre1b
                        calculhaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b
                        Else
                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h
                        End If
                        calculhaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b
                        Else
                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h
                        End If
                        calculhaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b
                        Else
                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h
                        End If
                        calculhaut.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculhaut.chiffre3.Text = "/"
                    calculhaut.chiffre4.Text = "/"
                    calculhaut.resultat2.Text = "/"
                    calculhaut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculhaut.chiffre5.Text = "/"
                    calculhaut.chiffre6.Text = "/"
                    calculhaut.resultat3.Text = "/"
                    calculhaut.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False
                End If
                ' The multiplier prefix follows the same per-row rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculhaut.m1.Text = nombrechiffre & " x"
                    calculhaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculhaut.m3.Text = nombrechiffre & " x"
                        calculhaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculhaut.m5.Text = nombrechiffre & " x"
                        calculhaut.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' If no search found an anchor, the piece goes back to triangle3_2's position, and its
        ' Enabled state is not changed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_5.Top = triangle3_2.Top
            triangle3_5.Left = triangle3_2.Left
        End If
        ' The counter is raised only here, after every check has passed. Any earlier Exit Sub
        ' leaves compteurtriangle unchanged. The new count is written into compteur, so the
        ' displayed value always matches the field.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
