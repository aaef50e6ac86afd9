' Handles the release of the draggable triangle piece triangle61_1 on Panel1. A right click swaps
' it for triangle61_2, and any other release tries to snap it beside a piece already placed. Up to
' three placement tries run in turn: first with the anchor on the piece's left, then on its right,
' then below it. Each try tests the anchor's side with couleur_triangle, snaps the piece, and
' looks for exact-position neighbours; each matched side's number, read through chiffrage, becomes
' a row in a new calculseul form. A colour mismatch or an overlap sends the piece back to
' triangle61_2's coordinates and ends the handler. Shared fields carry data between calls:
' couleur1 or chiffre is set before each helper call, and couleur or chiffreg, chiffred and
' chiffreh are read right after.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle61_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_1.MouseUpEvent
        ' A right click swaps in triangle61_2 in place of this piece. The placement logic below does
        ' not run after a right release.
        If e.button = 2 Then
            triangle61_1.Visible = False
            triangle61_2.Visible = True
            ' BringToFront raises triangle61_2 in its container's z-order, so it draws above any
            ' control that overlaps it.
            triangle61_2.BringToFront()
            Exit Sub
        End If
        ' Any button other than 2 reaches the placement code below, but only button 1 clears
        ' _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are cleared first so that only matches from this release count. The trg
        ' flags mark an anchor found, the trd flags a second piece beside this one, and the trh
        ' flags a piece underneath. The digit 1, 2 or 3 names the placement try that set each
        ' flag.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's own sides, used as the second operand in the
        ' form. chiffre1g is paired with a piece touching on the left, chiffre1d with one on the
        ' right, and chiffre1b with one underneath.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 5
        ' Try 1 looks for a placed piece that this one was dropped just to the right of. Each of
        ' the 61 × 3 = 183 generated names triggers a full scan of Panel1.Controls, and the same
        ' pattern repeats in every search below.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Only suffixes 2, 4 and 6 are searched as anchors or neighbours; pieces with odd
                ' suffixes take part only in the overlap checks.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece as placed, since this handler disables
                        ' triangle61_1 itself when it snaps. Anchors count only if their Top is
                        ' above socle1.Top minus triangle1_1's height; the neighbour searches
                        ' further down skip this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix and keeps
                            ' up to 12 characters. For example, triangle12_4 gives coul12_4d. The
                            ' final letter selects which side's colour name is built, here d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and the test two lines down
                            ' reads couleur right after it.
                            couleur_triangle()
                            ' The window allows plus or minus 10 pixels on each axis around the
                            ' spot 30 pixels right of the anchor at the same height. An anchor at
                            ' Left 100, Top 200 accepts a drop with Left 120 to 140 and Top 190 to
                            ' 210.
                            If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And (triangle61_1.Left - (ctrl.Left + 30)) <= 10 And (triangle61_1.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's d side is accepted for any couleur from 1 to 4; any
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre set to the same coul name
                                    ' that just passed the colour test, and its value is taken
                                    ' from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' searches below compare coordinates with =, without any
                                    ' tolerance.
                                    triangle61_1.Top = ctrl.Top
                                    triangle61_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed; the overlap checks skip
                                    ' it by name, so it never collides with itself.
                                    triangle61_1.Enabled = False
                                    ' The scan does not stop at a match, so any later matching
                                    ' control is compared against the already snapped position.
                                    trg1 = 1
                                Else
                                    ' A rejected colour returns the piece to triangle61_2's
                                    ' coordinates and stops the handler. No form opens and the
                                    ' counter stays unchanged.
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This searches for a second side in try 1: a placed piece whose Left is exactly this
        ' piece's Left + 30 at the same Top, meaning on the far side from the anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the g side is looked up, and only couleur 3
                                ' or 4 is accepted, a narrower set than for the anchor.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle61_1.Left + 30) = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after the snap moves the piece back and
                                        ' re-enables it, undoing the Enabled = False set when it
                                        ' snapped. trg1 stays 1, but Exit Sub skips every step
                                        ' that reads it.
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        triangle61_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The bottom side for try 1 is a placed piece exactly 53 pixels lower in the same column,
        ' whose h side must have couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The test needs exact equality, so the lower piece must already
                                ' sit on the same grid as the snapped position.
                                If (triangle61_1.Top + 53) = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        triangle61_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check covers suffixes 1, 3 and 5. A placed piece at exactly the same Top
        ' and Left means the spot is taken, so the drop is undone. It runs even when trg1 is 0.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle61_1, since after snapping it is
                            ' disabled and would otherwise match itself.
                            If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                triangle61_1.Enabled = True
                                triangle61_1.Top = triangle61_2.Top
                                triangle61_1.Left = triangle61_2.Left
                                triangle61_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' When try 1 succeeds, a new calculseul form is filled with one row per matched side. Each
        ' row pairs the neighbour's number with this piece's number on the touching side.
        If trg1 = 1 Then
            Dim affichage2 As New calculseul


            ' The form is shown before its labels are filled, and each successful release opens a
            ' separate instance.
            affichage2.Show()
            ' operation selects the operator: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                ' For addition the neighbour's number always goes first.
                affichage2.chiffre1.Text = chiffre2d
                affichage2.chiffre2.Text = chiffre1g
                affichage2.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts whichever operand compares greater first, and equal values
                    ' take the Else branch. For example, chiffre2d 3 and chiffre1g 1 give 3 - 1,
                    ' while chiffre2d 1 gives 1 - 1 with chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        affichage2.chiffre1.Text = chiffre2d
                        affichage2.chiffre2.Text = chiffre1g

                    Else
                        affichage2.chiffre1.Text = chiffre1g
                        affichage2.chiffre2.Text = chiffre2d
                    End If
                    affichage2.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds the Rnd generator from the system timer before each
                        ' draw.
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' yields 1 or 2 with equal odds. A result of 1 keeps the neighbour's
                        ' number first; 2 swaps the operands.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            affichage2.chiffre1.Text = chiffre2d
                            affichage2.chiffre2.Text = chiffre1g

                        Else
                            affichage2.chiffre1.Text = chiffre1g
                            affichage2.chiffre2.Text = chiffre2d
                        End If
                        affichage2.signe1.Text = "x"

                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first order as subtraction, so the
                            ' first operand is never the smaller one.
                            If chiffre2d > chiffre1g Then
                                affichage2.chiffre1.Text = chiffre2d
                                affichage2.chiffre2.Text = chiffre1g

                            Else
                                affichage2.chiffre1.Text = chiffre1g
                                affichage2.chiffre2.Text = chiffre2d
                            End If
                            affichage2.signe1.Text = ":"

                        End If
                    End If
                End If
            End If

            ' The second row is filled only when a right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d, following the same four operator rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    affichage2.chiffre3.Text = chiffre3g
                    affichage2.chiffre4.Text = chiffre1d

                    affichage2.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            affichage2.chiffre3.Text = chiffre3g
                            affichage2.chiffre4.Text = chiffre1d
                        Else
                            affichage2.chiffre3.Text = chiffre1d
                            affichage2.chiffre4.Text = chiffre3g
                        End If
                        affichage2.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                affichage2.chiffre3.Text = chiffre3g
                                affichage2.chiffre4.Text = chiffre1d
                            Else
                                affichage2.chiffre3.Text = chiffre1d
                                affichage2.chiffre4.Text = chiffre3g
                            End If
                            affichage2.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    affichage2.chiffre3.Text = chiffre3g
                                    affichage2.chiffre4.Text = chiffre1d
                                Else
                                    affichage2.chiffre3.Text = chiffre1d
                                    affichage2.chiffre4.Text = chiffre3g
                                End If
                                affichage2.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' The third row is filled only when a piece underneath matched, and pairs its
            ' chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    affichage2.chiffre5.Text = chiffre4h
                    affichage2.chiffre6.Text = chiffre1b

                    affichage2.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            affichage2.chiffre5.Text = chiffre4h
                            affichage2.chiffre6.Text = chiffre1b
                        Else
                            affichage2.chiffre5.Text = chiffre1b
                            affichage2.chiffre6.Text = chiffre4h
                        End If
                        affichage2.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                affichage2.chiffre5.Text = chiffre4h
                                affichage2.chiffre6.Text = chiffre1b
                            Else
                                affichage2.chiffre5.Text = chiffre1b
                                affichage2.chiffre6.Text = chiffre4h
                            End If
                            affichage2.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    affichage2.chiffre5.Text = chiffre4h
                                    affichage2.chiffre6.Text = chiffre1b
                                Else
                                    affichage2.chiffre5.Text = chiffre1b
                                    affichage2.chiffre6.Text = chiffre4h
                                End If
                                affichage2.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row without a matched neighbour gets slashes in both operands, and its answer box
            ' is blanked and disabled.
            If trd1 = 0 Then
                affichage2.chiffre3.Text = "/"

                affichage2.chiffre4.Text = "/"

                affichage2.resultat2.Text = "/"
                ' Disabling resultat2 keeps the empty row out of user input; resultat3 is handled
                ' the same way just below.
                affichage2.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                affichage2.chiffre5.Text = "/"
                affichage2.chiffre6.Text = "/"

                affichage2.resultat3.Text = "/"
                affichage2.resultat3.Enabled = False

            End If
            ' When only the first row is present, the total box is also blanked with a slash and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then
                affichage2.total.Text = "/"

                affichage2.total.Enabled = False

            End If
            ' When chiffremultiple is 1, every row shown gets nombrechiffre followed by " x" in
            ' its m labels. Row 1 always gets them; rows 2 and 3 only when their neighbour
            ' matched.
            If chiffremultiple = 1 Then

                affichage2.m1.Text = nombrechiffre & " x"

                affichage2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    affichage2.m3.Text = nombrechiffre & " x"

                    affichage2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    affichage2.m5.Text = nombrechiffre & " x"

                    affichage2.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' Try 2 runs only when try 1 found no anchor. It looks for a placed piece that this one
        ' was dropped just to the left of, using that anchor's g side with couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' An anchor at Left 100, Top 200 accepts a drop with Left 60 to 80
                                ' and Top 190 to 210, and the piece then snaps to Left 70, Top
                                ' 200.
                                If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And triangle61_1.Left - (ctrl.Left - 30) <= 10 And triangle61_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_1.Top = ctrl.Top
                                        triangle61_1.Left = ctrl.Left - 30
                                        triangle61_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and is neither read nor cleared
                                        ' elsewhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Try 2's second side lies further left. After the snap, Left - 30 is 60 pixels left
            ' of the anchor, and that piece's d side must have couleur 1 to 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The match is exact, so in the example above the neighbour
                                    ' must have Left 40 and Top 200.
                                    If (triangle61_1.Left - 30) = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The bottom side for try 2 uses the same test as try 1 and writes the same chiffre4h
            ' field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The test uses the snapped position, so the lower piece must
                                    ' be exactly 53 pixels down in the new column.
                                    If (triangle61_1.Top + 53) = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated because try 2 may have moved the piece onto an
            ' occupied spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Try 2's form pairs the anchor's chiffre2g with chiffre1d in row 1, the left
            ' neighbour's chiffre3d with chiffre1g in row 2, and chiffre4h with chiffre1b in row
            ' 3.
            If trg2 = 1 Then
                Dim affichage2 As New calculseul


                affichage2.Show()
                If operation = 1 Then
                    affichage2.chiffre1.Text = chiffre2g
                    affichage2.chiffre2.Text = chiffre1d

                    affichage2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' For example, chiffre2g 2 and chiffre1d 6 take the Else branch and show 6
                        ' - 2.
                        If chiffre2g > chiffre1d Then
                            affichage2.chiffre1.Text = chiffre2g
                            affichage2.chiffre2.Text = chiffre1d

                        Else
                            affichage2.chiffre1.Text = chiffre1d
                            affichage2.chiffre2.Text = chiffre2g
                        End If
                        affichage2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                affichage2.chiffre1.Text = chiffre2g
                                affichage2.chiffre2.Text = chiffre1d

                            Else
                                affichage2.chiffre1.Text = chiffre1d
                                affichage2.chiffre2.Text = chiffre2g
                            End If
                            affichage2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    affichage2.chiffre1.Text = chiffre2g
                                    affichage2.chiffre2.Text = chiffre1d
                                Else
                                    affichage2.chiffre1.Text = chiffre1d
                                    affichage2.chiffre2.Text = chiffre2g
                                End If
                                affichage2.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 is filled only when the second left-side neighbour matched in this try.
                If trd2 = 1 Then
                    If operation = 1 Then
                        affichage2.chiffre3.Text = chiffre3d

                        affichage2.chiffre4.Text = chiffre1g

                        affichage2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                affichage2.chiffre3.Text = chiffre3d
                                affichage2.chiffre4.Text = chiffre1g
                            Else
                                affichage2.chiffre3.Text = chiffre1g
                                affichage2.chiffre4.Text = chiffre3d
                            End If
                            affichage2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    affichage2.chiffre3.Text = chiffre3d
                                    affichage2.chiffre4.Text = chiffre1g
                                Else
                                    affichage2.chiffre3.Text = chiffre1g
                                    affichage2.chiffre4.Text = chiffre3d
                                End If
                                affichage2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        affichage2.chiffre3.Text = chiffre3d
                                        affichage2.chiffre4.Text = chiffre1g
                                    Else
                                        affichage2.chiffre3.Text = chiffre1g
                                        affichage2.chiffre4.Text = chiffre3d
                                    End If
                                    affichage2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 follows the same rules as in try 1, gated on trh2 instead of trh1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        affichage2.chiffre5.Text = chiffre4h

                        affichage2.chiffre6.Text = chiffre1b

                        affichage2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                affichage2.chiffre5.Text = chiffre4h
                                affichage2.chiffre6.Text = chiffre1b
                            Else
                                affichage2.chiffre5.Text = chiffre1b
                                affichage2.chiffre6.Text = chiffre4h
                            End If
                            affichage2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    affichage2.chiffre5.Text = chiffre4h
                                    affichage2.chiffre6.Text = chiffre1b
                                Else
                                    affichage2.chiffre5.Text = chiffre1b
                                    affichage2.chiffre6.Text = chiffre4h
                                End If
                                affichage2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        affichage2.chiffre5.Text = chiffre4h
                                        affichage2.chiffre6.Text = chiffre1b
                                    Else
                                        affichage2.chiffre5.Text = chiffre1b
                                        affichage2.chiffre6.Text = chiffre4h
                                    End If
                                    affichage2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trd2 = 0 Then
                    affichage2.chiffre3.Text = "/"
                    affichage2.chiffre4.Text = "/"

                    affichage2.resultat2.Text = "/"
                    affichage2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    affichage2.chiffre5.Text = "/"
                    affichage2.chiffre6.Text = "/"

                    affichage2.resultat3.Text = "/"
                    affichage2.resultat3.Enabled = False

                End If
                ' With neither extra neighbour in try 2, only row 1 remains, so the total is
                ' blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    affichage2.total.Text = "/"

                    affichage2.total.Enabled = False

                End If
                ' The m labels follow the same rule as in try 1: rows 2 and 3 get theirs only when
                ' trd2 or trh2 is 1.
                If chiffremultiple = 1 Then

                    affichage2.m1.Text = nombrechiffre & " x"

                    affichage2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        affichage2.m3.Text = nombrechiffre & " x"

                        affichage2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        affichage2.m5.Text = nombrechiffre & " x"

                        affichage2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        ' Try 3 runs only when neither side try found an anchor. The anchor here is a placed piece
        ' about 53 pixels below, found through its h side with couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The first two tests keep triangle61_1.Top - ctrl.Top + 53 near
                                ' zero, meaning the piece sits about 53 pixels above the anchor.
                                ' An anchor at Top 253 accepts Top 190 to 210 and snaps the piece
                                ' to 200; Left must be within 10 pixels of the anchor's Left.
                                If triangle61_1.Top - ctrl.Top + 53 <= 10 And triangle61_1.Top - ctrl.Top + 53 >= -10 And triangle61_1.Left - ctrl.Left <= 10 And triangle61_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle61_1.Top = ctrl.Top - 53

                                        triangle61_1.Left = ctrl.Left
                                        triangle61_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After snapping above the anchor, this searches for an exact neighbour 30 pixels to
            ' the left, whose d side must have couleur 1 to 4. A match writes chiffre3d and sets
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle61_1.Left - 30) = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a neighbour 30 pixels to the right, whose g side must have couleur 3
            ' or 4. A match writes chiffre3g and also sets trd3, so both sides share one flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-hand test mirrors the left-hand one: the same Top,
                                    ' and a Left exactly 30 pixels greater than the snapped piece.
                                    If (triangle61_1.Left + 30) = ctrl3.Left And triangle61_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check runs a third time, against the position chosen by try 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Try 3's form starts with the lower anchor's chiffre2h paired with chiffre1b in row
            ' 1.
            If trg3 = 1 Then
                Dim affichage2 As New calculseul


                affichage2.Show()
                ' The four operator branches order operands exactly as in the earlier forms, but
                ' use chiffre2h and chiffre1b.
                If operation = 1 Then
                    affichage2.chiffre1.Text = chiffre2h
                    affichage2.chiffre2.Text = chiffre1b

                    affichage2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            affichage2.chiffre1.Text = chiffre2h
                            affichage2.chiffre2.Text = chiffre1b
                        Else
                            affichage2.chiffre1.Text = chiffre1b
                            affichage2.chiffre2.Text = chiffre2h
                        End If
                        affichage2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                affichage2.chiffre1.Text = chiffre2h
                                affichage2.chiffre2.Text = chiffre1b

                            Else
                                affichage2.chiffre1.Text = chiffre1b
                                affichage2.chiffre2.Text = chiffre2h
                            End If
                            affichage2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    affichage2.chiffre1.Text = chiffre2h
                                    affichage2.chiffre2.Text = chiffre1b
                                Else
                                    affichage2.chiffre1.Text = chiffre1b
                                    affichage2.chiffre2.Text = chiffre2h
                                End If
                                affichage2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' When trd3 is set, row 2 is built from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        affichage2.chiffre3.Text = chiffre3d

                        affichage2.chiffre4.Text = chiffre1g

                        affichage2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                affichage2.chiffre3.Text = chiffre3d
                                affichage2.chiffre4.Text = chiffre1g
                            Else
                                affichage2.chiffre3.Text = chiffre1g
                                affichage2.chiffre4.Text = chiffre3d
                            End If
                            affichage2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    affichage2.chiffre3.Text = chiffre3d
                                    affichage2.chiffre4.Text = chiffre1g
                                Else
                                    affichage2.chiffre3.Text = chiffre1g
                                    affichage2.chiffre4.Text = chiffre3d
                                End If
                                affichage2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        affichage2.chiffre3.Text = chiffre3d
                                        affichage2.chiffre4.Text = chiffre1g
                                    Else
                                        affichage2.chiffre3.Text = chiffre1g
                                        affichage2.chiffre4.Text = chiffre3d
                                    End If
                                    affichage2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        affichage2.chiffre5.Text = chiffre4h

                        affichage2.chiffre6.Text = chiffre1b

                        affichage2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                affichage2.chiffre5.Text = chiffre4h
                                affichage2.chiffre6.Text = chiffre1b
                            Else
                                affichage2.chiffre5.Text = chiffre1b
                                affichage2.chiffre6.Text = chiffre4h
                            End If
                            affichage2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    affichage2.chiffre5.Text = chiffre4h
                                    affichage2.chiffre6.Text = chiffre1b
                                Else
                                    affichage2.chiffre5.Text = chiffre1b
                                    affichage2.chiffre6.Text = chiffre4h
                                End If
                                affichage2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        affichage2.chiffre5.Text = chiffre4h
                                        affichage2.chiffre6.Text = chiffre1b
                                    Else
                                        affichage2.chiffre5.Text = chiffre1b
                                        affichage2.chiffre6.Text = chiffre4h
                                    End If
                                    affichage2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trd3 = 0 Then
                    affichage2.chiffre3.Text = "/"
                    affichage2.chiffre4.Text = "/"

                    affichage2.resultat2.Text = "/"
                    affichage2.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    affichage2.chiffre5.Text = "/"
                    affichage2.chiffre6.Text = "/"

                    affichage2.resultat3.Text = "/"
                    affichage2.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    affichage2.total.Text = "/"

                    affichage2.total.Enabled = False

                End If

                ' As in the other tries, the m labels for rows 2 and 3 depend on their own flags.
                If chiffremultiple = 1 Then

                    affichage2.m1.Text = nombrechiffre & " x"

                    affichage2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        affichage2.m3.Text = nombrechiffre & " x"

                        affichage2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        affichage2.m5.Text = nombrechiffre & " x"

                        affichage2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Each successful anchor counts as one more placed piece, and the running count is written
        ' to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no try found an anchor, the piece returns to triangle61_2's coordinates. It stays
        ' enabled, because it is disabled only when it snaps to an anchor.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle61_1.Top = triangle61_2.Top : triangle61_1.Left = triangle61_2.Left

    End Sub
End Class
