' Handles the release of the draggable piece triangle56_5 on Panel1. A right release swaps it for
' triangle56_6; any other release tries to snap it against pieces already fixed on the board. Up
' to three placement attempts run in turn, each a first scan with a ±10 pixel tolerance followed
' by exact scans for further neighbours, and flags shared across the class make a successful
' attempt block the later ones. A neighbour's codes are fetched by putting a "coul…" key in
' couleur1 or chiffre, calling couleur_triangle or chiffrage, and reading couleur, chiffreg,
' chiffred or chiffreh back afterwards. A successful snap opens a calculseul form filled with one
' to three operations built from neighbour numbers and this piece's own numbers, then raises the
' placed-piece counter, while a rejected colour or an overlap sends the piece back to
' triangle56_2's position and leaves the handler.
Imports System
Imports System.Runtime.InteropServices
Imports System.Media
Imports System.Threading.Thread
Imports System.Random
Imports System.Console
Imports System.Windows.Forms
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection path restores the piece to triangle56_2's Top and Left, so that piece's
    ''' position serves as the return spot; the handler keeps no other record of where the drag
    ''' began.
    ''' </summary>
    Private Sub triangle56_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_5.MouseUpEvent
        ' The control reports buttons as 1 for left and 2 for right. A right click swaps in
        ' triangle56_6 and brings it to the front; the placement checks below do not run after a
        ' right release.
        If e.button = 2 Then
            triangle56_5.Visible = False
            ' triangle56_6 is not moved here, so it appears at whatever location it already holds.
            triangle56_6.Visible = True
            triangle56_6.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for a left release. Any button value other than 1 or 2 still
        ' falls through to the placement logic below, with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These nine flags record what matched during this release: trg1, trg2 and trg3 mark which
        ' of the three attempts snapped, and the trd and trh flags with the same index mark extra
        ' neighbours found after that snap. They are class fields, so they must be zeroed on every
        ' release before any scan reads them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own three numbers, fixed for triangle56_5 at 4, 2 and 3. Each one is the
        ' partner operand for a neighbour number in the forms below; for example, a number read
        ' through chiffred is paired with chiffre1g.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1b = 3

        ' First attempt. Names triangle1_2 to triangle61_6 with even suffixes only are built,
        ' which is 183 names, and each name is matched by walking every control in Panel1. The
        ' cost of a scan therefore grows with 183 times the panel's control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                'Rechercher si le triangle est déjà utilisé
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, and only those whose Top
                        ' is above socle1.Top minus one piece height. For example, with socle1.Top
                        ' at 500 and a height of 53, a candidate needs a Top below 447.
                        If ctrl.Enabled = False And ctrl.Top() < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_4 gives the key coul12_4d. The check below
                            ' reads couleur after couleur_triangle() runs with that key in
                            ' couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test with a ±10 pixel window around the spot 30 pixels to the
                            ' right of the candidate. Example: a candidate at Left 200, Top 100
                            ' and this piece at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 =
                            ' -5, both inside the window, so the piece is pulled to Left 230, Top
                            ' 100.
                            If triangle56_5.Top - ctrl.Top <= 10 And triangle56_5.Top - ctrl.Top >= -10 And triangle56_5.Left - (ctrl.Left + 30) <= 10 And triangle56_5.Left - (ctrl.Left + 30) >= -10 Then
                                'gauche
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage() is given the same key through chiffre, and its
                                    ' result is read from chiffred. The result is copied into
                                    ' chiffre2d at once because the later neighbour scans call
                                    ' chiffrage() again and would overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly to the candidate's grid spot,
                                    ' which is what lets the following scans use exact equality
                                    ' instead of a tolerance.
                                    triangle56_5.Top() = ctrl.Top()
                                    triangle56_5.Left() = ctrl.Left() + 30
                                    ' Disabling the piece marks it as placed, the state that every
                                    ' scan in this handler treats as a fixed piece.
                                    triangle56_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected: the piece jumps back to triangle56_2's position
                                    ' and the handler ends before any form or counter update.
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' The second scan runs only after a first-attempt snap. It needs a neighbour at exactly
        ' the same Top with a Left 30 pixels greater, reads that neighbour's "g" key, and accepts
        ' codes 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    'Rechercher si le triangle est déjà utilisé
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a piece snapped to Left 230, Top 100 matches only a
                                ' neighbour at Left 260, Top 100.
                                If triangle56_5.Left + 30 = ctrl2.Left And triangle56_5.Top() = ctrl2.Top() Then
                                    'droite
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This number ends up in the form's second row as
                                        ' chiffre3g.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash here re-enables the piece as well as moving it
                                        ' back, because the first scan has already disabled it.
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Third scan: it looks for a neighbour exactly 53 pixels below at the same Left and reads
        ' it through its "h" key. Codes 1 to 4 are all accepted, so only a code outside that range
        ' rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    'Rechercher si le triangle est déjà utilisé
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle56_5.Top + 53 = ctrl3.Top And triangle56_5.Left = ctrl3.Left Then
                                    'bas
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three attempts and is used
                                        ' only in the form's third row.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' Overlap check over the odd-suffix names triangle1_1 to triangle61_5, a range that
        ' includes triangle56_5 itself. The name test skips the piece, so its own disabled state
        ' after a snap is not counted as a clash. Any other disabled piece at exactly the same Top
        ' and Left sends this piece home. This loop runs whether or not the first attempt snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                triangle56_5.Enabled = True
                                triangle56_5.Top = triangle56_2.Top
                                triangle56_5.Left = triangle56_2.Left
                                triangle56_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Form for the first attempt. A new calculseul instance is created and shown on each
        ' successful drop, so successive drops open separate windows. Row 1 always pairs chiffre2d
        ' with chiffre1g; rows 2 and 3 are filled only when their flags are set.
        If trg1 = 1 Then

            'calcul gauche
            Dim calcul_gauche As New calculseul
            ' The form is shown before its labels are filled, so the values below are written into
            ' a window that is already visible.
            calcul_gauche.Show()
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves the row's operands and sign untouched.
            If operation = 1 Then
                'situation +
                calcul_gauche.chiffre1.Text = chiffre2d
                calcul_gauche.chiffre2.Text = chiffre1g
                calcul_gauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number goes first. For example, chiffre2d 7 with
                ' chiffre1g 4 shows 7 - 4, while 3 with 4 shows 4 - 3. Equal values take the Else
                ' branch, which shows the same pair in either order.
                If chiffre2d > chiffre1g Then
                    'situation -
                    calcul_gauche.chiffre1.Text = chiffre2d
                    calcul_gauche.chiffre2.Text = chiffre1g
                Else
                    'situation -
                    calcul_gauche.chiffre1.Text = chiffre1g
                    calcul_gauche.chiffre2.Text = chiffre2d
                End If
                calcul_gauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                'situation x
                Randomize()
                ' Rnd() returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' 1 or 2 with equal odds. A 1 keeps the neighbour number first and a 2 swaps the
                ' order. Randomize() reseeds from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul_gauche.chiffre1.Text = chiffre2d
                    calcul_gauche.chiffre2.Text = chiffre1g
                Else
                    calcul_gauche.chiffre1.Text = chiffre1g
                    calcul_gauche.chiffre2.Text = chiffre2d
                End If
                calcul_gauche.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    'situation : 
                    calcul_gauche.chiffre1.Text = chiffre2d
                    calcul_gauche.chiffre2.Text = chiffre1g
                Else
                    'situation :
                    calcul_gauche.chiffre1.Text = chiffre1g
                    calcul_gauche.chiffre2.Text = chiffre2d
                End If
                calcul_gauche.signe1.Text = ":"
            End If


            ' Row 2 pairs the neighbour number chiffre3g with chiffre1d and follows the same sign
            ' and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_gauche.chiffre3.Text = chiffre3g
                    calcul_gauche.chiffre4.Text = chiffre1d
                    calcul_gauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        'situation -
                        calcul_gauche.chiffre3.Text = chiffre3g
                        calcul_gauche.chiffre4.Text = chiffre1d
                    Else
                        calcul_gauche.chiffre3.Text = chiffre1d
                        calcul_gauche.chiffre4.Text = chiffre3g
                    End If
                    calcul_gauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'situation x
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_gauche.chiffre3.Text = chiffre3g
                        calcul_gauche.chiffre4.Text = chiffre1d
                    Else
                        calcul_gauche.chiffre3.Text = chiffre1d
                        calcul_gauche.chiffre4.Text = chiffre3g
                    End If
                    calcul_gauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        'situation :
                        calcul_gauche.chiffre3.Text = chiffre3g
                        calcul_gauche.chiffre4.Text = chiffre1d
                    Else

                        calcul_gauche.chiffre3.Text = chiffre1d
                        calcul_gauche.chiffre4.Text = chiffre3g
                    End If
                    calcul_gauche.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs chiffre4h with chiffre1b and follows the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_gauche.chiffre5.Text = chiffre4h
                    calcul_gauche.chiffre6.Text = chiffre1b
                    calcul_gauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        'situation -
                        calcul_gauche.chiffre5.Text = chiffre4h
                        calcul_gauche.chiffre6.Text = chiffre1b

                    Else
                        calcul_gauche.chiffre5.Text = chiffre1b
                        calcul_gauche.chiffre6.Text = chiffre4h
                    End If
                    calcul_gauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'situation x
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_gauche.chiffre5.Text = chiffre4h
                        calcul_gauche.chiffre6.Text = chiffre1b
                    Else
                        calcul_gauche.chiffre5.Text = chiffre1b
                        calcul_gauche.chiffre6.Text = chiffre4h
                    End If
                    calcul_gauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul_gauche.chiffre5.Text = chiffre4h
                        calcul_gauche.chiffre6.Text = chiffre1b
                    Else

                        calcul_gauche.chiffre5.Text = chiffre1b
                        calcul_gauche.chiffre6.Text = chiffre4h
                    End If
                    calcul_gauche.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result box. The result
            ' box is also disabled, so it cannot take an answer.
            If trd1 = 0 Then
                calcul_gauche.chiffre3.Text = "/"
                calcul_gauche.chiffre4.Text = "/"
                calcul_gauche.resultat2.Text = "/"
                calcul_gauche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_gauche.chiffre5.Text = "/"
                calcul_gauche.chiffre6.Text = "/"
                calcul_gauche.resultat3.Text = "/"
                calcul_gauche.resultat3.Enabled = False

            End If
            ' The total box is blanked and disabled only when both extra rows are missing; a
            ' single extra row keeps it usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul_gauche.total.Text = "/"
                calcul_gauche.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed by
            ' " x" as a prefix; for example, nombrechiffre 3 gives "3 x". Labels for missing rows
            ' keep whatever text they already had.
            If chiffremultiple = 1 Then
                calcul_gauche.m1.Text = nombrechiffre & " x"
                calcul_gauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_gauche.m3.Text = nombrechiffre & " x"
                    calcul_gauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_gauche.m5.Text = nombrechiffre & " x"
                    calcul_gauche.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second attempt, tried only when the first did not snap. It uses the same ±10 window but
        ' centres it on the spot 30 pixels to the left of the candidate, reads the candidate's "g"
        ' key, and accepts codes 2 or 4. A snap sets both trg2 and gauche to 1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    'Rechercher si le triangle est déjà utilisé
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top() < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 300, Top 100 and the piece at Left
                                ' 265, Top 108 give 265 - 270 = -5 and 8, both inside the window,
                                ' so the piece moves to Left 270, Top 100.
                                If triangle56_5.Top - ctrl.Top <= 10 And triangle56_5.Top - ctrl.Top >= -10 And triangle56_5.Left - (ctrl.Left - 30) <= 10 And triangle56_5.Left - (ctrl.Left - 30) >= -10 Then
                                    'droite
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_5.Top() = ctrl.Top()
                                        triangle56_5.Left() = ctrl.Left() - 30
                                        triangle56_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Rejection returns the piece home and leaves before any
                                        ' form or counter update.
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Looks for a neighbour exactly 30 pixels further left at the same Top, read through
            ' its "d" key and accepted with codes 3 or 4; the result goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'Rechercher si le triangle est déjà utilisé
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_5.Left - 30 = ctrl2.Left() And triangle56_5.Top() = ctrl2.Top() Then
                                        'gauche
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Same check below the piece as in the first attempt; a match overwrites chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'Rechercher si le triangle est déjà utilisé
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle56_5.Top + 53 = ctrl3.Top() And triangle56_5.Left() = ctrl3.Left() Then
                                        'bas
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check is repeated after the second attempt's placement, again skipping
            ' the piece's own name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left

                                    triangle56_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second attempt. Its rows pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b, using the same sign and ordering rules as
            ' the first form.
            If trg2 = 1 Then

                'calcul droite
                Dim calcul_droite As New calculseul
                calcul_droite.Show()
                If operation = 1 Then
                    calcul_droite.chiffre1.Text = chiffre2g
                    calcul_droite.chiffre2.Text = chiffre1d
                    calcul_droite.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_droite.chiffre1.Text = chiffre2g
                        calcul_droite.chiffre2.Text = chiffre1d
                    Else
                        calcul_droite.chiffre1.Text = chiffre1d
                        calcul_droite.chiffre2.Text = chiffre2g
                    End If
                    calcul_droite.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as in the first form: 1 keeps chiffre2g first and 2 puts
                    ' chiffre1d first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_droite.chiffre1.Text = chiffre2g
                        calcul_droite.chiffre2.Text = chiffre1d

                    Else
                        calcul_droite.chiffre1.Text = chiffre1d
                        calcul_droite.chiffre2.Text = chiffre2g
                    End If

                    calcul_droite.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_droite.chiffre1.Text = chiffre2g
                        calcul_droite.chiffre2.Text = chiffre1d
                    Else
                        calcul_droite.chiffre1.Text = chiffre1d
                        calcul_droite.chiffre2.Text = chiffre2g
                    End If
                    calcul_droite.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_droite.chiffre3.Text = chiffre3d
                        calcul_droite.chiffre4.Text = chiffre1g
                        calcul_droite.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_droite.chiffre3.Text = chiffre3d
                            calcul_droite.chiffre4.Text = chiffre1g
                        Else
                            calcul_droite.chiffre3.Text = chiffre1g
                            calcul_droite.chiffre4.Text = chiffre3d
                        End If
                        calcul_droite.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_droite.chiffre3.Text = chiffre3d
                            calcul_droite.chiffre4.Text = chiffre1g
                        Else
                            calcul_droite.chiffre3.Text = chiffre1g
                            calcul_droite.chiffre4.Text = chiffre3d
                        End If

                        calcul_droite.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_droite.chiffre3.Text = chiffre3d
                            calcul_droite.chiffre4.Text = chiffre1g
                        Else
                            calcul_droite.chiffre3.Text = chiffre1g
                            calcul_droite.chiffre4.Text = chiffre3d
                        End If
                        calcul_droite.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_droite.chiffre5.Text = chiffre4h
                        calcul_droite.chiffre6.Text = chiffre1b
                        calcul_droite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_droite.chiffre5.Text = chiffre4h
                            calcul_droite.chiffre6.Text = chiffre1b
                        Else
                            calcul_droite.chiffre5.Text = chiffre1b
                            calcul_droite.chiffre6.Text = chiffre4h
                        End If
                        calcul_droite.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_droite.chiffre5.Text = chiffre4h
                            calcul_droite.chiffre6.Text = chiffre1b

                        Else
                            calcul_droite.chiffre5.Text = chiffre1b
                            calcul_droite.chiffre6.Text = chiffre4h
                        End If
                        calcul_droite.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_droite.chiffre5.Text = chiffre4h
                            calcul_droite.chiffre6.Text = chiffre1b

                        Else
                            calcul_droite.chiffre5.Text = chiffre1b
                            calcul_droite.chiffre6.Text = chiffre4h
                        End If
                        calcul_droite.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked and disabled in the same way as in the
                ' first form, keyed here on trd2 and trh2.
                If trd2 = 0 Then
                    calcul_droite.chiffre3.Text = "/"
                    calcul_droite.chiffre4.Text = "/"
                    calcul_droite.resultat2.Text = "/"
                    calcul_droite.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_droite.chiffre5.Text = "/"
                    calcul_droite.chiffre6.Text = "/"
                    calcul_droite.resultat3.Text = "/"
                    calcul_droite.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_droite.total.Text = "/"
                    calcul_droite.total.Enabled = False
                End If

                ' Multiplier prefixes follow trd2 and trh2 for the extra rows.
                If chiffremultiple = 1 Then
                    calcul_droite.m1.Text = nombrechiffre & " x"
                    calcul_droite.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_droite.m3.Text = nombrechiffre & " x"
                        calcul_droite.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_droite.m5.Text = nombrechiffre & " x"
                        calcul_droite.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, tried only when neither side attempt snapped. The ±10 window is centred
        ' 53 pixels above the candidate. Example: a candidate at Top 200, Left 120 and the piece
        ' at Top 150, Left 125 give 150 - 200 + 53 = 3 and 5, both inside the window, so the piece
        ' moves to Top 147, Left 120.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    'Rechercher si le triangle est déjà utilisé
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top() < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle56_5.Top - ctrl.Top + 53 <= 10 And triangle56_5.Top - ctrl.Top + 53 >= -10 And triangle56_5.Left - ctrl.Left <= 10 And triangle56_5.Left - ctrl.Left >= -10 Then
                                    'haut 
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece sits exactly 53 pixels above the candidate,
                                        ' the same vertical spacing that the other attempts'
                                        ' below-checks expect.
                                        triangle56_5.Top() = ctrl.Top() - 53
                                        triangle56_5.Left() = ctrl.Left()
                                        triangle56_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' After the vertical snap, the piece looks for a neighbour on its left at the same
            ' Top, exactly 30 pixels away. That neighbour is read through its "d" key, accepted
            ' with codes 3 or 4, and its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'Rechercher si le triangle est déjà utilisé
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_5.Left() - 30 = ctrl2.Left() And triangle56_5.Top() = ctrl2.Top() Then
                                        'gauche
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Right-hand neighbour scan at Left + 30, read through the "g" key with codes 2 or 4
            ' and stored in chiffre3g. It sets the same trd3 flag as the left-hand scan.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'Rechercher si le triangle est déjà utilisé
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_5.Left() + 30 = ctrl3.Left() And triangle56_5.Top() = ctrl3.Top() Then
                                        'droite
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' Overlap check for the third attempt, with the same exclusion of the piece's own
            ' name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left

                                    triangle56_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third attempt: row 1 pairs chiffre2h with chiffre1b and row 2 pairs
            ' chiffre3d with chiffre1g, with the usual sign and ordering rules.
            If trg3 = 1 Then

                'calcul bas
                Dim calcul_bas As New calculseul
                calcul_bas.Show()
                If operation = 1 Then
                    calcul_bas.chiffre1.Text = chiffre2h
                    calcul_bas.chiffre2.Text = chiffre1b
                    calcul_bas.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul_bas.chiffre1.Text = chiffre2h
                        calcul_bas.chiffre2.Text = chiffre1b
                    Else
                        calcul_bas.chiffre1.Text = chiffre1b
                        calcul_bas.chiffre2.Text = chiffre2h
                    End If
                    calcul_bas.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_bas.chiffre1.Text = chiffre2h
                        calcul_bas.chiffre2.Text = chiffre1b

                    Else
                        calcul_bas.chiffre1.Text = chiffre1b
                        calcul_bas.chiffre2.Text = chiffre2h
                    End If
                    calcul_bas.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_bas.chiffre1.Text = chiffre2h
                        calcul_bas.chiffre2.Text = chiffre1b

                    Else
                        calcul_bas.chiffre1.Text = chiffre1b
                        calcul_bas.chiffre2.Text = chiffre2h
                    End If
                    calcul_bas.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_bas.chiffre3.Text = chiffre3d
                        calcul_bas.chiffre4.Text = chiffre1g
                        calcul_bas.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_bas.chiffre3.Text = chiffre3d
                            calcul_bas.chiffre4.Text = chiffre1g
                        Else
                            calcul_bas.chiffre3.Text = chiffre1g
                            calcul_bas.chiffre4.Text = chiffre3d
                        End If
                        calcul_bas.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_bas.chiffre3.Text = chiffre3d
                            calcul_bas.chiffre4.Text = chiffre1g

                        Else
                            calcul_bas.chiffre3.Text = chiffre1g
                            calcul_bas.chiffre4.Text = chiffre3d
                        End If

                        calcul_bas.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_bas.chiffre3.Text = chiffre3d
                            calcul_bas.chiffre4.Text = chiffre1g
                        Else

                            calcul_bas.chiffre3.Text = chiffre1g
                            calcul_bas.chiffre4.Text = chiffre3d
                        End If
                        calcul_bas.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_bas.chiffre5.Text = chiffre4h
                        calcul_bas.chiffre6.Text = chiffre1b
                        calcul_bas.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_bas.chiffre5.Text = chiffre4h
                            calcul_bas.chiffre6.Text = chiffre1b
                        Else
                            calcul_bas.chiffre5.Text = chiffre1b
                            calcul_bas.chiffre6.Text = chiffre4h
                        End If
                        calcul_bas.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_bas.chiffre5.Text = chiffre4h
                            calcul_bas.chiffre6.Text = chiffre1b

                        Else
                            calcul_bas.chiffre5.Text = chiffre1b
                            calcul_bas.chiffre6.Text = chiffre4h
                        End If
                        calcul_bas.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_bas.chiffre5.Text = chiffre4h
                            calcul_bas.chiffre6.Text = chiffre1b

                        Else
                            calcul_bas.chiffre5.Text = chiffre1b
                            calcul_bas.chiffre6.Text = chiffre4h
                        End If
                        calcul_bas.signe3.Text = ":"
                    End If
                End If
                ' Blanking of absent rows and of the total follows the same pattern as in the
                ' other two forms, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul_bas.chiffre3.Text = "/"
                    calcul_bas.chiffre4.Text = "/"
                    calcul_bas.resultat2.Text = "/"
                    calcul_bas.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_bas.chiffre5.Text = "/"
                    calcul_bas.chiffre6.Text = "/"
                    calcul_bas.resultat3.Text = "/"
                    calcul_bas.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_bas.total.Text = "/"
                    calcul_bas.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul_bas.m1.Text = nombrechiffre & " x"
                    calcul_bas.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_bas.m3.Text = nombrechiffre & " x"
                        calcul_bas.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_bas.m5.Text = nombrechiffre & " x"
                        calcul_bas.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The placed-piece counter grows by one only when an attempt snapped and no later check
        ' sent the piece home, because every rejection exits before this point. The new count is
        ' written to compteur as its text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


        ' A release that matched no candidate puts the piece back at triangle56_2's position. No
        ' attempt disabled it, so it stays enabled and can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_5.Top = triangle56_2.Top
            triangle56_5.Left = triangle56_2.Left
        End If

    End Sub

End Class
