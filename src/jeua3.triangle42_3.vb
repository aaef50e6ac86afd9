' Handles the mouse release on the draggable triangle piece triangle42_3 in Panel1. A right click
' swaps it for triangle42_4; a left release tries to attach it to a piece already on the board.
' Pieces on the board are the disabled controls named "triangle<n>_<k>". Each candidate edge's
' colour is read through the form-level couleur1 / couleur_triangle / couleur trio, and its number
' through chiffre / chiffrage. Three anchors are tried in order: right of a piece, left of a
' piece, then above one. Once an anchor holds, exact-position neighbours are checked, and any
' colour mismatch or overlap returns the piece to triangle42_2's coordinates. A successful drop
' opens a calculseul worksheet with one arithmetic row per touching edge, chosen by operation, and
' increments the placement counter.
Imports System.Drawing.Color
Imports System.IO.File
Imports System.Windows.Forms.DialogResult
Imports System.Media

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    Private Sub triangle42_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_3.MouseUpEvent

        ' In the ActiveX mouse-event convention, 1 is the left button and 2 the right. Exit Sub
        ' follows, so after a right click the placement checks below do not run for triangle42_3.
        If e.button = 2 Then
            ' Only visibility and z-order change here; triangle42_4's position is not set by this
            ' handler, so it appears wherever it already sits.
            triangle42_3.Visible = False
            triangle42_4.Visible = True
            triangle42_4.BringToFront()
            Exit Sub
        End If

        ' Clearing _mouseDown on a left release ends the drag state that this form-level field
        ' holds between mouse events.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The flags are form-level fields that survive from the previous drop, so they must be
        ' zeroed first. Otherwise a stale 1 would run or skip whole blocks below and fill
        ' worksheet rows from an older placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Numbers on this piece's own edges. Throughout the handler, chiffre1g is paired with a
        ' neighbour's d-edge number, chiffre1d with a neighbour's g-edge number, and chiffre1b
        ' with a neighbour's h-edge number.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1b = 7

        'triangle du haut 
        For a = 1 To 61
            ' Only the even suffixes _2, _4 and _6 are scanned as anchors, so triangle42_3 itself
            ' (odd suffix) can never be its own anchor. Odd-suffix pieces are looked at only in
            ' the overlap test further down.
            For b = 2 To 6 Step 2

                ' Each of the 61 × 3 = 183 names is compared with every control in Panel1, so one
                ' scan is 183 full passes over Panel1.Controls. Names with no matching control are
                ' simply skipped.
                triangle = "triangle" & (a) & "_" & (b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because this handler marks a snapped piece
                        ' by disabling it. The Top bound also keeps only pieces whose Top is less
                        ' than socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix; 12 is just an upper bound on its length. For
                            ' triangle17_4 this gives couleur1 = "coul17_4d", which names that
                            ' piece's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour lookup runs for every disabled candidate, even ones too
                            ' far away to snap, but couleur is only acted on after the distance
                            ' test below passes.
                            Call couleur_triangle()
                            ' The target spot is 30 px right of the anchor at the same Top, with
                            ' ±10 px tolerance on each axis. Example: anchor at Left 300, Top 120
                            ' gives target Left 330. A drop at Left 338, Top 113 differs by 8 and
                            ' -7, so it snaps; a drop at Left 341 is 11 off and does not.
                            If triangle42_3.Top - ctrl.Top <= 10 And triangle42_3.Top - ctrl.Top >= -10 And triangle42_3.Left - (ctrl.Left + 30) <= 10 And triangle42_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On an anchor's d edge only colour codes 1 and 4 are accepted;
                                ' any other code rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the number named by chiffre. Its d-edge
                                    ' result is copied into chiffre2d at once, because the next
                                    ' chiffrage call made for another edge can overwrite chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is moved exactly onto the target spot. This is why
                                    ' the neighbour checks that follow can use exact equality
                                    ' instead of a tolerance.
                                    triangle42_3.Top = ctrl.Top
                                    triangle42_3.Left = ctrl.Left + 30
                                    ' Disabling the piece is what marks it as placed, since every
                                    ' scan in this handler considers only disabled controls.
                                    triangle42_3.Enabled = False
                                    ' The scan keeps going after a match. A later candidate that
                                    ' also passes can re-snap the piece and overwrite chiffre2d,
                                    ' so the last passing candidate wins.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle42_2's
                                    ' coordinates and ends the handler, so no worksheet opens and
                                    ' the counter is not incremented.
                                    triangle42_3.Top = triangle42_2.Top
                                    triangle42_3.Left = triangle42_2.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Neighbour scans run only after a successful anchor and match by exact coordinates.
        ' Example: snapped at Left 200, Top 100, this scan wants a placed piece at Left 230, Top
        ' 100.
        If trg1 = 1 Then
            'triangle du bas à gauche
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & (c) & "_" & (d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the g edge is read, not the d edge used for
                                ' the anchor.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle42_3.Left + 30 = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
                                    ' Every colour code from 1 to 4 passes on this edge; any other
                                    ' code undoes the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g keeps this neighbour's g-edge number for the
                                        ' second worksheet row.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' Re-enabling is needed because the anchor step already
                                        ' disabled the piece. If it stayed disabled at
                                        ' triangle42_2's spot, later scans would treat it as a
                                        ' placed piece.
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        triangle42_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This second neighbour scan also depends only on trg1, not on whether the first neighbour
        ' was found, so either neighbour can be present without the other.
        If trg1 = 1 Then
            'triangle du bas à droite
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Top + 53 is the vertical offset to the neighbour checked here.
                                ' For a piece at Top 100, Left 200 it looks for a placed piece at
                                ' Top 153, Left 200.
                                If triangle42_3.Top + 53 = ctrl3.Top And triangle42_3.Left = ctrl3.Left Then

                                    ' Only colour codes 2 and 4 pass on an h edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds the third worksheet row and is shared by
                                        ' all three anchoring blocks.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' The piece is disabled from the anchor step, so it is
                                        ' re-enabled as it is sent back.
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        triangle42_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap test: odd suffixes 1, 3 and 5 name pieces from the same set as triangle42_3. If
        ' one of them is already placed at exactly this Top and Left, the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & (h) & "_" & (i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes the piece itself. Once snapped it is disabled
                            ' and sits at its own position, so without this test every snapped
                            ' drop would be rejected.
                            If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then

                                ' Re-enabling and returning the piece keeps it from staying
                                ' registered as placed on a spot already taken. Exit Sub then
                                ' skips the worksheet and the counter.
                                triangle42_3.Enabled = True
                                triangle42_3.Top = triangle42_2.Top
                                triangle42_3.Left = triangle42_2.Left
                                triangle42_3.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only after the anchor, both neighbour scans and the overlap test have passed
        ' without an Exit Sub.
        If trg1 = 1 Then 'ouvre la feuille de calcul, ici une seule feuille parce qu'il y a juste à droite

            Dim fds1 As calculseul
            'triangle du bas
            fds1 = New calculseul()

            ' A new, non-modal calculseul is created on every successful drop, so several
            ' worksheets can be open at once. Its fields are filled after it is shown.
            fds1.Show()


            'triangle de gauche
            If operation = 1 Then 'addition
                ' Addition writes the anchor's d-edge number first and this piece's chiffre1g
                ' second.
                fds1.chiffre1.Text = chiffre2d
                fds1.chiffre2.Text = chiffre1g
                fds1.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
                ' For subtraction the larger value goes first, so the difference cannot be
                ' negative. For example, chiffre2d = 4 against chiffre1g = 7 shows 7 - 4. On a tie
                ' the Else branch runs, which gives the same pair either way.
                If chiffre2d > chiffre1g Then
                    fds1.chiffre1.Text = chiffre2d
                    fds1.chiffre2.Text = chiffre1g
                Else
                    fds1.chiffre1.Text = chiffre1g
                    fds1.chiffre2.Text = chiffre2d
                End If

                fds1.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication

                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) maps Rnd's range [0,
                ' 1) onto [1, 3) and truncates, so mul is 1 or 2 with even odds and decides which
                ' factor is written first.
                Randomize()

                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    fds1.chiffre1.Text = chiffre2d
                    fds1.chiffre2.Text = chiffre1g
                Else
                    fds1.chiffre1.Text = chiffre1g
                    fds1.chiffre2.Text = chiffre2d
                End If

                fds1.signe1.Text = "x"

            ElseIf operation = 4 Then 'division
                ' Division uses the same larger-first order as subtraction, so 7 and 4 show as 7 :
                ' 4.
                If chiffre2d > chiffre1g Then
                    fds1.chiffre1.Text = chiffre2d
                    fds1.chiffre2.Text = chiffre1g
                Else
                    fds1.chiffre1.Text = chiffre1g
                    fds1.chiffre2.Text = chiffre2d
                End If

                fds1.signe1.Text = ":"

            End If

            'triangle du bas à droite
            If trd1 = 1 Then

                ' The second row pairs the neighbour's g-edge number chiffre3g with this piece's
                ' chiffre1d, using the same per-operation ordering as the first row.
                If operation = 1 Then 'addition
                    fds1.chiffre3.Text = chiffre3g
                    fds1.chiffre4.Text = chiffre1d
                    fds1.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then
                        fds1.chiffre3.Text = chiffre3g
                        fds1.chiffre4.Text = chiffre1d
                    Else
                        fds1.chiffre3.Text = chiffre1d
                        fds1.chiffre4.Text = chiffre3g
                    End If

                    fds1.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        fds1.chiffre3.Text = chiffre3g
                        fds1.chiffre4.Text = chiffre1d
                    Else
                        fds1.chiffre3.Text = chiffre1d
                        fds1.chiffre4.Text = chiffre3g
                    End If

                    fds1.signe2.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        fds1.chiffre3.Text = chiffre3g
                        fds1.chiffre4.Text = chiffre1d
                    Else
                        fds1.chiffre3.Text = chiffre1d
                        fds1.chiffre4.Text = chiffre3g
                    End If

                    fds1.signe2.Text = ":"

                End If

            End If

            'triangle du haut
            If trh1 = 1 Then

                ' The third row pairs the h-edge number chiffre4h with chiffre1b, again with
                ' larger-first order for subtraction and division and a random order for
                ' multiplication.
                If operation = 1 Then 'addition
                    fds1.chiffre5.Text = chiffre4h
                    fds1.chiffre6.Text = chiffre1b
                    fds1.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre4h > chiffre1b Then
                        fds1.chiffre5.Text = chiffre4h
                        fds1.chiffre6.Text = chiffre1b
                    Else
                        fds1.chiffre5.Text = chiffre1b
                        fds1.chiffre6.Text = chiffre4h
                    End If

                    fds1.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        fds1.chiffre5.Text = chiffre4h
                        fds1.chiffre6.Text = chiffre1b
                    Else
                        fds1.chiffre5.Text = chiffre1b
                        fds1.chiffre6.Text = chiffre4h
                    End If

                    fds1.signe3.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        fds1.chiffre5.Text = chiffre4h
                        fds1.chiffre6.Text = chiffre1b
                    Else
                        fds1.chiffre5.Text = chiffre1b
                        fds1.chiffre6.Text = chiffre4h
                    End If

                    fds1.signe3.Text = ":"

                End If

            End If

            ' A missing neighbour turns its row into "/" markers and disables that row's result
            ' box. The operand boxes of that row are still whatever the form started with before
            ' being overwritten by "/".
            If trd1 = 0 Then
                fds1.chiffre3.Text = "/"
                fds1.chiffre4.Text = "/"
                fds1.resultat2.Text = "/"
                fds1.resultat2.Enabled = False
            End If

            ' The third row is blanked independently of the second, so any mix of present and
            ' missing neighbours gives a consistent sheet.
            If trh1 = 0 Then
                fds1.chiffre5.Text = "/"
                fds1.chiffre6.Text = "/"
                fds1.resultat3.Text = "/"
                fds1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both optional rows are missing, leaving the
            ' first row as the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                fds1.total.Text = "/"
                fds1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used row shows nombrechiffre & " x" on both of its
            ' operand labels. Labels of rows without a neighbour are left unchanged.
            If chiffremultiple = 1 Then 'permet d'afficher le nombre choisi

                fds1.m1.Text = nombrechiffre & " x"
                fds1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    fds1.m3.Text = nombrechiffre & " x"
                    fds1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then
                    fds1.m5.Text = nombrechiffre & " x"
                    fds1.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If


        ' Runs only when the right-side anchor attempt found nothing. The piece is now tried to
        ' the left of a placed piece, at ctrl.Left - 30.
        If trg1 = 0 Then

            'triangle de gauche     
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & (a) & "_" & (b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same ±10 px tolerance, now around a target 30 px left of the
                                ' anchor. An anchor at Left 300, Top 120 accepts drops with Left
                                ' 260..280 and Top 110..130, and snaps the piece to Left 270, Top
                                ' 120.
                                If triangle42_3.Top - ctrl.Top <= 10 And triangle42_3.Top - ctrl.Top >= -10 And triangle42_3.Left - (ctrl.Left - 30) <= 10 And triangle42_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge is read here, and every code from 1 to 4
                                    ' passes.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is the anchor's number for the first row of
                                        ' this worksheet.
                                        chiffre2g = chiffreg

                                        triangle42_3.Top = ctrl.Top
                                        triangle42_3.Left = ctrl.Left - 30
                                        triangle42_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch of the handler,
                                        ' recording that the left-side anchor was used.
                                        gauche = 1
                                    Else
                                        ' A rejected colour returns the piece without touching
                                        ' Enabled and ends the handler, so no later attempt runs.
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The neighbour is now expected on the other side: Left - 30 at the same Top, read on
            ' its d edge with codes 1 or 4. Example: snapped at Left 270, Top 120, it looks for a
            ' piece at Left 240, Top 120.
            If trg2 = 1 Then
                'triangle du bas à gauche
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle42_3.Left - 30 = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d later pairs with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' Re-enabled because the anchor step disabled the
                                            ' piece before this mismatch was found.
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same h-edge check at Top + 53 as in the first attempt, storing into the shared
            ' chiffre4h.
            If trg2 = 1 Then
                'triangle du bas à droite
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle42_3.Top + 53 = ctrl3.Top And triangle42_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Unlike the neighbour scans, this overlap test runs whether or not trg2 is 1. A drop
            ' that never snapped but lands exactly on a placed odd-suffix piece is also sent back.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & (h) & "_" & (i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then

                                    triangle42_3.Enabled = True
                                    triangle42_3.Top = triangle42_2.Top
                                    triangle42_3.Left = triangle42_2.Left
                                    triangle42_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The worksheet opens only when the left-side anchor held; otherwise control falls
            ' through to the above-anchor attempt.
            If trg2 = 1 Then
                'additionne les triangle 
                Dim fds2 As calculseul

                fds2 = New calculseul()

                fds2.Show()
                If operation = 1 Then 'addition

                    ' In this attempt the first row pairs the anchor's g-edge number chiffre2g
                    ' with this piece's chiffre1d, mirroring the first attempt.
                    fds2.chiffre1.Text = chiffre2g
                    fds2.chiffre2.Text = chiffre1d
                    fds2.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    ' Subtraction again writes the larger value first; on a tie the Else branch
                    ' writes chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        fds2.chiffre1.Text = chiffre2g
                        fds2.chiffre2.Text = chiffre1d
                    Else
                        fds2.chiffre1.Text = chiffre1d
                        fds2.chiffre2.Text = chiffre2g
                    End If

                    fds2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication

                    Randomize()

                    ' mul is 1 or 2, so each ordering of the two factors comes up about half the
                    ' time.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        fds2.chiffre1.Text = chiffre2g
                        fds2.chiffre2.Text = chiffre1d
                    Else
                        fds2.chiffre1.Text = chiffre1d
                        fds2.chiffre2.Text = chiffre2g
                    End If

                    fds2.signe1.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        fds2.chiffre1.Text = chiffre2g
                        fds2.chiffre2.Text = chiffre1d
                    Else
                        fds2.chiffre1.Text = chiffre1d
                        fds2.chiffre2.Text = chiffre2g
                    End If

                    fds2.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then 'addition
                        ' The second row pairs the d-edge neighbour chiffre3d with chiffre1g.
                        fds2.chiffre3.Text = chiffre3d
                        fds2.chiffre4.Text = chiffre1g
                        fds2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            fds2.chiffre3.Text = chiffre3d
                            fds2.chiffre4.Text = chiffre1g
                        Else
                            fds2.chiffre3.Text = chiffre1g
                            fds2.chiffre4.Text = chiffre3d
                        End If

                        fds2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            fds2.chiffre3.Text = chiffre3d
                            fds2.chiffre4.Text = chiffre1g
                        Else
                            fds2.chiffre3.Text = chiffre1g
                            fds2.chiffre4.Text = chiffre3d
                        End If

                        fds2.signe2.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            fds2.chiffre3.Text = chiffre3d
                            fds2.chiffre4.Text = chiffre1g
                        Else
                            fds2.chiffre3.Text = chiffre1g
                            fds2.chiffre4.Text = chiffre3d
                        End If

                        fds2.signe2.Text = ":"

                    End If
                End If


                If trh2 = 1 Then

                    If operation = 1 Then 'addition
                        ' The third row uses chiffre4h from this drop's h-edge scan together with
                        ' chiffre1b.
                        fds2.chiffre5.Text = chiffre4h
                        fds2.chiffre6.Text = chiffre1b
                        fds2.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            fds2.chiffre5.Text = chiffre4h
                            fds2.chiffre6.Text = chiffre1b
                        Else
                            fds2.chiffre5.Text = chiffre1b
                            fds2.chiffre6.Text = chiffre4h
                        End If

                        fds2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            fds2.chiffre5.Text = chiffre4h
                            fds2.chiffre6.Text = chiffre1b
                        Else
                            fds2.chiffre5.Text = chiffre1b
                            fds2.chiffre6.Text = chiffre4h
                        End If

                        fds2.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            fds2.chiffre5.Text = chiffre4h
                            fds2.chiffre6.Text = chiffre1b
                        Else
                            fds2.chiffre5.Text = chiffre1b
                            fds2.chiffre6.Text = chiffre4h
                        End If

                        fds2.signe3.Text = ":"

                    End If

                End If

                ' Rows for missing neighbours get "/" markers and a disabled result box, as in the
                ' first worksheet.
                If trd2 = 0 Then
                    fds2.chiffre3.Text = "/"
                    fds2.chiffre4.Text = "/"
                    fds2.resultat2.Text = "/"
                    fds2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fds2.chiffre5.Text = "/"
                    fds2.chiffre6.Text = "/"
                    fds2.resultat3.Text = "/"
                    fds2.resultat3.Enabled = False
                End If
                ' The total is disabled only when both optional rows are absent.
                If trd2 = 0 And trh2 = 0 Then
                    fds2.total.Text = "/"
                    fds2.total.Enabled = False
                End If

                ' Operand labels show nombrechiffre & " x" only when chiffremultiple is 1, and
                ' only on rows that have a real pair.
                If chiffremultiple = 1 Then

                    fds2.m1.Text = nombrechiffre & " x"
                    fds2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        fds2.m3.Text = nombrechiffre & " x"
                        fds2.m4.Text = nombrechiffre & " x"

                    End If


                    If trh2 = 1 Then
                        fds2.m5.Text = nombrechiffre & " x"
                        fds2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' Last attempt, run only when neither side anchor held: the piece is tried directly above
        ' a placed piece, using that piece's h edge.
        If trg1 = 0 And trg2 = 0 Then

            'triangle du haut     
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & (a) & "_" & (b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The +53 term sets the target Top to ctrl.Top - 53, placing this
                                ' piece above the anchor. For an anchor at Top 200, Left 300,
                                ' drops with Top 137..157 and Left 290..310 snap to Top 147, Left
                                ' 300.
                                If triangle42_3.Top - ctrl.Top + 53 <= 10 And triangle42_3.Top - ctrl.Top + 53 >= -10 And triangle42_3.Left - ctrl.Left <= 10 And triangle42_3.Left - ctrl.Left >= -10 Then
                                    ' On the anchor's h edge only codes 2 and 4 pass, as in the
                                    ' h-edge neighbour scans.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h is the anchor's number for the first row of
                                        ' this worksheet.
                                        chiffre2h = chiffreh

                                        triangle42_3.Top = ctrl.Top - 53
                                        triangle42_3.Left = ctrl.Left
                                        triangle42_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A colour mismatch returns the piece and ends the
                                        ' handler; Enabled is not changed in this branch.
                                        triangle42_3.Top = triangle42_2.Top
                                        triangle42_3.Left = triangle42_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' First neighbour: a piece at Left - 30 on the same Top, read on its d edge and
            ' accepted for codes 1 or 4.
            If trg3 = 1 Then
                'triangle du bas à gauche
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle42_3.Left - 30 = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d is stored for the second row.
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A piece at Left + 30 on the same Top also sets trd3, this time reading its g edge
            ' with codes 1 to 4 accepted and storing chiffre3g.
            If trg3 = 1 Then
                'triangle du bas à droite
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle42_3.Left + 30 = ctrl3.Left And triangle42_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            ' Re-enabled because the anchor step already disabled
                                            ' the piece.
                                            triangle42_3.Top = triangle42_2.Top
                                            triangle42_3.Left = triangle42_2.Left
                                            triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap test as in the other attempts, run whether or not trg3 is 1, with the
            ' piece itself excluded by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & (h) & "_" & (i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then

                                    triangle42_3.Enabled = True
                                    triangle42_3.Top = triangle42_2.Top
                                    triangle42_3.Left = triangle42_2.Left
                                    triangle42_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The worksheet opens only when the above-anchor held.
            If trg3 = 1 Then
                'additionne les triangle 
                Dim fds3 As calculseul

                fds3 = New calculseul()

                fds3.Show()
                'triangle du haut 
                If operation = 1 Then 'addition

                    ' The first row pairs the anchor's h-edge number chiffre2h with chiffre1b.
                    fds3.chiffre1.Text = chiffre2h
                    fds3.chiffre2.Text = chiffre1b
                    fds3.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2h > chiffre1b Then
                        fds3.chiffre1.Text = chiffre2h
                        fds3.chiffre2.Text = chiffre1b
                    Else
                        fds3.chiffre1.Text = chiffre1b
                        fds3.chiffre2.Text = chiffre2h
                    End If

                    fds3.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        fds3.chiffre1.Text = chiffre2h
                        fds3.chiffre2.Text = chiffre1b
                    Else
                        fds3.chiffre1.Text = chiffre1b
                        fds3.chiffre2.Text = chiffre2h
                    End If

                    fds3.signe1.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        fds3.chiffre1.Text = chiffre2h
                        fds3.chiffre2.Text = chiffre1b
                    Else
                        fds3.chiffre1.Text = chiffre1b
                        fds3.chiffre2.Text = chiffre2h
                    End If

                    fds3.signe1.Text = ":"

                End If

                'triangle du bas à gauche
                If trd3 = 1 Then

                    ' The second row, shown when trd3 is 1, pairs chiffre3d with chiffre1g.
                    If operation = 1 Then 'addition
                        fds3.chiffre3.Text = chiffre3d
                        fds3.chiffre4.Text = chiffre1g
                        fds3.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            fds3.chiffre3.Text = chiffre3d
                            fds3.chiffre4.Text = chiffre1g
                        Else
                            fds3.chiffre3.Text = chiffre1g
                            fds3.chiffre4.Text = chiffre3d
                        End If

                        fds3.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            fds3.chiffre3.Text = chiffre3d
                            fds3.chiffre4.Text = chiffre1g
                        Else
                            fds3.chiffre3.Text = chiffre1g
                            fds3.chiffre4.Text = chiffre3d
                        End If

                        fds3.signe2.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            fds3.chiffre3.Text = chiffre3d
                            fds3.chiffre4.Text = chiffre1g
                        Else
                            fds3.chiffre3.Text = chiffre1g
                            fds3.chiffre4.Text = chiffre3d
                        End If

                        fds3.signe2.Text = ":"

                    End If

                End If

                'triangle du bas
                If trh3 = 1 Then

                    ' The third row is filled only when trh3 is 1, pairing chiffre4h with
                    ' chiffre1b.
                    If operation = 1 Then 'addition
                        fds3.chiffre5.Text = chiffre4h
                        fds3.chiffre6.Text = chiffre1b
                        fds3.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            fds3.chiffre5.Text = chiffre4h
                            fds3.chiffre6.Text = chiffre1b
                        Else
                            fds3.chiffre5.Text = chiffre1b
                            fds3.chiffre6.Text = chiffre4h
                        End If

                        fds3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            fds3.chiffre5.Text = chiffre4h
                            fds3.chiffre6.Text = chiffre1b
                        Else
                            fds3.chiffre5.Text = chiffre1b
                            fds3.chiffre6.Text = chiffre4h
                        End If

                        fds3.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            fds3.chiffre5.Text = chiffre4h
                            fds3.chiffre6.Text = chiffre1b
                        Else
                            fds3.chiffre5.Text = chiffre1b
                            fds3.chiffre6.Text = chiffre4h
                        End If

                        fds3.signe3.Text = ":"

                    End If

                End If

                ' The second and third rows are blanked with "/" and their result boxes disabled
                ' whenever their flag is 0.
                If trd3 = 0 Then
                    fds3.chiffre3.Text = "/"
                    fds3.chiffre4.Text = "/"
                    fds3.resultat2.Text = "/"
                    fds3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fds3.chiffre5.Text = "/"
                    fds3.chiffre6.Text = "/"
                    fds3.resultat3.Text = "/"
                    fds3.resultat3.Enabled = False
                End If
                ' As in the other worksheets, the total is disabled only when both optional rows
                ' are blank.
                If trd3 = 0 And trh3 = 0 Then
                    fds3.total.Text = "/"
                    fds3.total.Enabled = False
                End If

                ' Operand labels get nombrechiffre & " x" only for rows that hold a pair, and only
                ' when chiffremultiple is 1.
                If chiffremultiple = 1 Then

                    fds3.m1.Text = nombrechiffre & " x"
                    fds3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        fds3.m3.Text = nombrechiffre & " x"
                        fds3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        fds3.m5.Text = nombrechiffre & " x"
                        fds3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' compteurtriangle counts drops that anchored and passed every check. Each rejection above
        ' exits before this point, so rejected drops are never counted; compteur then shows the
        ' new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that found no anchor in any of the three attempts goes back to triangle42_2's
        ' coordinates without a worksheet. Enabled is left unchanged, since no anchor step
        ' disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_3.Top = triangle42_2.Top
            triangle42_3.Left = triangle42_2.Left
        End If

    End Sub
End Class
