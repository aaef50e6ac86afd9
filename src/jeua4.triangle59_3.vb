' Handles the release of the triangle59_3 piece on Panel1: a right click swaps it for
' triangle59_4, and any other release tries to snap it against a piece already placed. Three
' placements are tried in a fixed order (left-of a piece, right-of a piece, then below a piece),
' and the first that fits wins. Each fitting neighbour edge is checked with couleur_triangle and
' its digit is read with chiffrage, so both helpers exchange data only through the shared fields
' couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh. A successful snap opens a calculseul
' window with up to three rows built from those digits and the current operation. Any rejection
' sends the piece back to the position of triangle59_2.
Imports System.Math
Imports System.Windows.Forms.AxHost
Imports System.Media
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Permissions
Imports System.Security.Policy
Imports System.Object
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Everything the checks use (the trg, trd and trh flags, the chiffre digits and couleur) lives
    ''' in shared fields, not locals. That is why each release first resets the flags it owns.
    ''' </summary>
    Private Sub triangle59_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_3.MouseUpEvent
        ' Button codes follow the ActiveX mouse event: 1 is the left button, 2 the right. A right
        ' click leaves the handler, so the placement checks below do not run.
        If e.button = 2 Then

            ' The right click only swaps which of the two pieces is shown. BringToFront makes sure
            ' triangle59_4 draws above any piece that overlaps it on the panel.
            triangle59_3.Visible = False
            triangle59_4.Visible = True
            triangle59_4.BringToFront()
            Exit Sub
        End If
        ' For any button code other than 1 or 2, _mouseDown keeps its value, but the placement
        ' logic below still runs.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Reset the nine placement flags on every release, so a flag set by an earlier drop cannot
        ' make this drop look snapped. The order in which they are set later decides which
        ' calculation block runs.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own digits for its left, right and bottom sides. The calculation
        ' rows pair each of them with a neighbour's digit: for example, chiffre1g goes with
        ' chiffre2d in the first row of the left-of case.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 3

        'triangle opérant à gauche
        For a = 1 To 61 Step 1
            ' Candidate pieces are looked up by name, from triangle1_2 to triangle61_6 with even
            ' suffixes only (2, 4, 6), which is 183 names. triangle59_3 has an odd suffix, so this
            ' loop can never match the piece being dropped.
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' Each of the 183 names triggers a full pass over Panel1.Controls, so the cost
                ' grows with both the name range and the number of controls on the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables a piece once it snaps, so Enabled = False is what
                        ' marks a placed piece here. Only placed pieces whose Top lies above
                        ' socle1.Top minus one piece height count as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid starting at character 9 keeps everything after "triangle":
                            ' "triangle12_4" becomes "coul12_4d". The trailing letter picks the
                            ' side being asked about (d, g or h).
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call. The test therefore depends on
                            ' couleur_triangle setting couleur from the name placed in couleur1.
                            couleur_triangle()
                            ' The snap target is the point 30 pixels right of the candidate, at
                            ' the same Top, with a tolerance of 10 pixels on each axis. Example:
                            ' with the candidate at Left 100 and Top 200, a drop at Left 137 and
                            ' Top 195 gives differences of 7 and -5, so it snaps to (130, 200).
                            If triangle59_3.Top - ctrl.Top <= 10 And triangle59_3.Top - ctrl.Top >= -10 And triangle59_3.Left - (ctrl.Left + 30) <= 10 And triangle59_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this side only colour codes 2 and 4 are accepted. Any other
                                ' code sends the piece back, even though the position itself
                                ' fitted.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage is expected to leave the neighbour's right-side
                                    ' digit in chiffred. It is copied at once because the later
                                    ' chiffrage calls reuse the same shared fields.
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact coordinates. The neighbour checks
                                    ' below rely on this, since they compare with plain equality
                                    ' and no tolerance.
                                    triangle59_3.Top = ctrl.Top
                                    triangle59_3.Left = ctrl.Left + 30
                                    ' The scan keeps going after a snap. Later candidates are
                                    ' compared against the new, snapped position, so a second
                                    ' match within 10 pixels would move the piece again and
                                    ' overwrite chiffre2d.
                                    triangle59_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection restores the position of triangle59_2. Enabled is
                                    ' not touched, because in this loop the piece is only disabled
                                    ' on success.
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'triangle opérant à droite
        If trg1 = 1 Then
            ' This runs only after a left-of snap and looks for a placed piece that touches the
            ' new right edge of triangle59_3.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    ' Unlike the anchor scan, this one has no socle1 height limit: any disabled
                    ' piece with an even suffix can be the neighbour.
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The piece must sit exactly 30 pixels to the right at the same
                                ' Top. Because the snapped piece has exact coordinates, any other
                                ' offset never matches.
                                If triangle59_3.Left + 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then

                                    ' Any colour code from 1 to 4 is accepted on this edge. A
                                    ' different code rejects the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's left digit becomes the first number of
                                        ' the second calculation row, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' here must re-enable it as well as move it back.
                                        ' Otherwise it would still count as a placed piece in
                                        ' later scans.
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        triangle59_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle opérant en haut
        If trg1 = 1 Then
            ' A neighbour below counts only when its Top is exactly 53 pixels lower and its Left
            ' is the same as the piece's.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle59_3.Top + 53 = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then

                                    ' Only colour codes 3 and 4 are accepted on the bottom edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row in all three placement
                                        ' cases, always paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A rejection here undoes the whole snap, even though the
                                        ' left and right checks have already passed.
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        triangle59_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'cas où l'une des flèches touche un triangle dont l'autre ne touche pas
        For h = 1 To 61 Step 1
            ' This check uses the odd-suffix names 1, 3 and 5 instead. The name test below
            ' excludes triangle59_3 itself, because its suffix 3 falls in this range.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Another placed piece already sits at exactly the same spot, so the
                            ' snap is undone. The trg1 flag stays set, but Exit Sub skips both the
                            ' calculation window and the counter.
                            If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then

                                ' Enabled is set to True twice. Only the final state matters: the
                                ' piece is movable again and back at the position of triangle59_2.
                                triangle59_3.Enabled = True
                                triangle59_3.Top = triangle59_2.Top
                                triangle59_3.Left = triangle59_2.Left
                                triangle59_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'calculs du triangle lorsqu'il n'y a aucune flèche l'entourant et qu'une flèche le touche
        If trg1 = 1 Then 'flèche gauche touche le triangle
            ' A fresh calculseul window is created and shown for each successful snap. Its fields
            ' are filled after Show, so they change while it is already on screen.
            Dim cal As New calculseul
            cal.Show()
            ' The row is left untouched when operation is not 1 to 4, because no branch matches.
            If operation = 1 Then 'operation addition
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then 'operation soustraction
                ' The larger digit goes first, and ties take the Else branch. Example: chiffre2d =
                ' 4 against chiffre1g = 9 shows 9 - 4.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then 'operation multiplication
                ' Randomize reseeds from the system timer on every multiplication row, so the
                ' factor order is not repeatable between runs.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2, each with
                ' about the same chance. This picks which of the two factors is shown first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf operation = 4 Then 'operation division
                ' Division uses the same larger-first rule as subtraction. Example: 4 and 9 show 9
                ' : 4.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If
            ' The second row is filled only if the right-side neighbour passed its colour check.
            If trd1 = 1 Then
                If operation = 1 Then 'operation addition
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then 'operation soustraction
                    ' The larger-first rule applies here too, with chiffre1d on the piece's side.
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then 'operation multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"
                ElseIf operation = 4 Then 'operation division
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only if a neighbour below was accepted.
            If trh1 = 1 Then
                If operation = 1 Then 'operation addition
                    cal.chiffre5.Text = chiffre4h
                    cal.chiffre6.Text = chiffre1b
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then 'operation soustraction
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then 'operation multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then 'operation division
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = ":"
                End If
            End If
            ' Without a right neighbour, row two shows slashes and its result box is disabled, so
            ' it cannot be answered.
            If trd1 = 0 Then

                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If
            ' Without a neighbour below, row three is blanked and disabled in the same way.
            If trh1 = 0 Then

                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With at least one
            ' extra row, the total stays editable.
            If trd1 = 0 And trh1 = 0 Then

                cal.total.Text = "/"
                cal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a label made from nombrechiffre,
            ' a space and "x". For example, 3 gives "3 x". Labels m3 to m6 are set only for the
            ' rows that exist.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " " & "x"
                cal.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " " & "x"
                    cal.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " " & "x"
                    cal.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        'calculs du triangle lorsqu'il n'y a aucune flèche l'entourant et que plusieurs flèches le touchent
        If trg1 = 0 Then

            ' This second placement is tried only when the left-of snap did not happen. It uses
            ' the same even-suffix scan, but it targets the left side of the candidate.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This is the same anchor filter as before: a placed piece that lies
                            ' above socle1.Top minus one piece height.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is now 30 pixels left of the candidate, with the same
                                ' 10-pixel tolerance. Example: a candidate at Left 200 and Top 150
                                ' with a drop at Left 165 and Top 158 gives differences of -5 and
                                ' 8, so it snaps to (170, 150).
                                If triangle59_3.Top - ctrl.Top <= 10 And triangle59_3.Top - ctrl.Top >= -10 And triangle59_3.Left - (ctrl.Left - 30) <= 10 And triangle59_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The candidate's left edge accepts any colour code from 1 to
                                    ' 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' Here the candidate's left digit is paired with the
                                        ' piece's own right digit, chiffre1d, in row one.
                                        chiffre2g = chiffreg
                                        triangle59_3.Top = ctrl.Top
                                        triangle59_3.Left = ctrl.Left - 30
                                        triangle59_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. This handler never
                                        ' clears it or reads it.
                                        gauche = 1
                                    Else
                                        ' The piece was not disabled yet on this path, so moving
                                        ' it back is enough.
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'triangle opérant à droite
            If trg2 = 1 Then
                ' After a right-of snap, the neighbour check looks to the left. A placed piece
                ' exactly 30 pixels left at the same Top must show colour 2 or 4 on its right
                ' side.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' This is exact equality again, valid because the snap set
                                    ' precise coordinates.
                                    If triangle59_3.Left - 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A failed neighbour check undoes the snap and
                                            ' re-enables the piece.
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle opérant en haut
            If trg2 = 1 Then
                ' The bottom neighbour test is identical to the one in the first case and writes
                ' the same chiffre4h field.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly 53 pixels lower at the same
                                    ' Left.
                                    If triangle59_3.Top + 53 = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'cas où l'une des flèches touche un triangle dont l'autre ne touche pas
            For h = 1 To 61 Step 1
                ' This is the duplicate-position check again. Any placed odd-suffix piece other
                ' than triangle59_3 at the same spot cancels the drop.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' trg2 stays 1 after this exit, but the reset at the top of the
                                ' next release clears it.
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then

                                    triangle59_3.Enabled = True
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calculs du triangle lorsqu'il n'y a aucune flèche l'entourant et qu'une flèche le touche
            If trg2 = 1 Then 'flèche gauche touche le triangle

                ' This window is filled like the first one, but with the digit pairs mirrored for
                ' a piece that now sits on the right.
                Dim cal As New calculseul
                cal.Show()

                ' Row one pairs the anchor's left digit, chiffre2g, with chiffre1d.
                If operation = 1 Then 'operation addition
                    cal.chiffre1.Text = chiffre2g
                    cal.chiffre2.Text = chiffre1d
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then 'operation soustraction
                    ' Example: chiffre2g = 7 against chiffre1d = 1 (its value set at the top)
                    ' shows 7 - 1.
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then 'operation multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then 'operation division
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's right digit, chiffre3d, with the piece's
                ' chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then 'operation addition
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then 'operation soustraction
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then 'operation multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then 'operation division
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the same bottom pairing as the first case.
                If trh2 = 1 Then

                    If operation = 1 Then 'operation addition
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then 'operation soustraction
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then 'operation multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then 'operation division
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules are the same as in the first window, keyed on trd2 and trh2.
                If trd2 = 0 Then

                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If

                ' The multiplier labels follow the same per-row rule as in the first window.
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " " & "x"
                    cal.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        cal.m3.Text = nombrechiffre & " " & "x"
                        cal.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        cal.m5.Text = nombrechiffre & " " & "x"
                        cal.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        'triangle placé strictement en dessous du socle (trg1=0 trg2=0)
        If trg1 = 0 And trg2 = 0 Then


            ' This third placement runs only when neither side snap happened. It tries to put the
            ' piece directly above a placed anchor.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Only anchors above the socle1 height limit are considered, as in the
                            ' other two scans.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The target Top is 53 pixels above the candidate, at the same
                                ' Left, with a 10-pixel tolerance. Example: a candidate at Top 300
                                ' and Left 120 with a drop at Top 250 and Left 115 gives 250 - 300
                                ' + 53 = 3 and -5, so it snaps to (247, 120).
                                If triangle59_3.Top - ctrl.Top + 53 <= 10 And triangle59_3.Top - ctrl.Top + 53 >= -10 And triangle59_3.Left - ctrl.Left <= 10 And triangle59_3.Left - ctrl.Left >= -10 Then

                                    ' The candidate's side with suffix h must show colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Subtracting 53 reproduces exactly the vertical spacing
                                        ' that the other branches test with Top + 53.
                                        triangle59_3.Top = ctrl.Top - 53
                                        triangle59_3.Left = ctrl.Left
                                        triangle59_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' No snap has been made yet, so only the position is
                                        ' restored.
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle opérant à droite
            If trg3 = 1 Then
                ' After stacking, a placed piece exactly 30 pixels to the left must show colour 2
                ' or 4 on its right side.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' This test compares exact coordinates, as in the other
                                    ' branches.
                                    If triangle59_3.Left - 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle opérant à gauche

            If trg3 = 1 Then
                ' The check on the other side also sets trd3, not trh3. Either side neighbour
                ' therefore enables row two.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' The piece must sit exactly 30 pixels right at the same Top.
                                    If triangle59_3.Left + 30 = ctrl3.Left And triangle59_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' This writes chiffre3g, while row two of this window
                                            ' displays chiffre3d.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'cas où l'une des flèches touche un triangle dont l'autre ne touche pas
            For h = 1 To 61 Step 1
                ' The duplicate-position check is repeated for the stacked placement.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then

                                    triangle59_3.Enabled = True
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calculs du triangle lorsqu'il n'y a aucune flèche l'entourant et qu'une flèche le touche
            If trg3 = 1 Then 'flèche gauche touche le triangle

                ' Row one pairs the anchor's digit, chiffre2h, with the piece's chiffre1b.
                Dim cal As New calculseul
                cal.Show()

                If operation = 1 Then 'operation addition
                    cal.chiffre1.Text = chiffre2h
                    cal.chiffre2.Text = chiffre1b
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then 'operation soustraction
                    ' Example: chiffre2h = 2 against chiffre1b = 3 takes the Else branch and shows
                    ' 3 - 2.
                    If chiffre2h > chiffre1b Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then 'operation multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then 'operation division
                    If chiffre2h > chiffre1b Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = ":"
                End If
                ' Row two pairs chiffre3d with chiffre1g, as in the second window.
                If trd3 = 1 Then

                    If operation = 1 Then 'operation addition
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then 'operation soustraction
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then 'operation multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then 'operation division
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                ' trh3 is only ever reset to 0 in this handler, so on this path row three is
                ' blanked by the trh3 = 0 block below.
                If trh3 = 1 Then

                    If operation = 1 Then 'operation addition
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then 'operation soustraction
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then 'operation multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then 'operation division
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If
                ' Row two is blanked when neither side neighbour was accepted.
                If trd3 = 0 Then

                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If
                ' The total is disabled only when both extra rows are blanked.
                If trd3 = 0 And trh3 = 0 Then

                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If

                ' The multiplier labels follow the same per-row rule as in the other two windows.
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " " & "x"
                    cal.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        cal.m3.Text = nombrechiffre & " " & "x"
                        cal.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        cal.m5.Text = nombrechiffre & " " & "x"
                        cal.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' The counter grows only when a snap survived every check. Any Exit Sub above returns
        ' before this point, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The integer is converted to text implicitly when it is assigned to Text.
            compteur.Text = compteurtriangle
        End If
        ' No placement fitted at all, so the piece returns to the position of triangle59_2. Its
        ' Enabled state was never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_3.Top = triangle59_2.Top
            triangle59_3.Left = triangle59_2.Left
        End If
    End Sub

End Class
