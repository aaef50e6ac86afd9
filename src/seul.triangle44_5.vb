' Handles the release of the draggable piece triangle44_5 on the board in Panel1. It tries to snap
' the piece against an already placed piece, checks the coloured edges of its new neighbours, and
' opens a calculseul window of arithmetic pairs built from the matching edge numbers. Three anchor
' attempts run in a fixed order: to the right of a placed piece, then to its left, then above it.
' A later attempt runs only when every earlier one found no anchor. The shared fields trg/trd/trh,
' chiffre*, couleur1/couleur and chiffre carry state between the steps, and a placed piece is
' marked by Enabled = False. Any rejection sends the piece back to the position of triangle44_2.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Three outcomes are possible. The piece snaps and disabled, a calculation window opens and
    ''' the counter rises. It is sent back to triangle44_2's position. Or, on a right click, it is
    ''' swapped for triangle44_6.
    ''' </summary>
    Private Sub triangle44_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_5.MouseUpEvent
        ' The right button (2) hides this piece and shows triangle44_6 in its place. The drop checks
        ' below do not run on triangle44_5.
        If e.button = 2 Then
            ' BringToFront keeps triangle44_6 above any overlapping controls in the panel. Because
            ' the method exits here, the flags are not reset and the counter is not touched.
            triangle44_5.Visible = False
            triangle44_6.Visible = True
            triangle44_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Buttons other than 1 and 2 skip this line but
        ' still run every drop check below.
        If e.button = 1 Then _mouseDown = False

        ' These flags are not declared in this method, so values from an earlier release would
        ' leak into this one unless they are zeroed first. trgN marks an accepted anchor for
        ' attempt N, and trdN/trhN mark accepted side and bottom neighbours.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are this piece's own edge numbers: left 3, right 6, bottom 2. The pairing below
        ' shows how they are used: chiffre1g faces an anchor's right edge, chiffre1d faces a right
        ' neighbour's left edge, and chiffre1b faces the piece underneath.
        chiffre1g = 3 : chiffre1d = 6 : chiffre1b = 2

        ' partie droite ligne du haut

        For a = 1 To 61
            ' Only names with suffix 2, 4 or 6 are scanned here, so triangle44_5 (odd suffix)
            ' never matches itself. That gives 61 × 3 = 183 candidate names, and each one is
            ' compared against every control in Panel1.
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control is treated as a placed piece. It must also sit higher
                        ' than socle1.Top minus one piece height (triangle1_1.Height), which
                        ' excludes pieces resting at that base level.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starts at character 9 and takes up to 12 characters, which is
                            ' the rest of the name. For example, "triangle7_2" gives "7_2", so
                            ' couleur1 becomes "coul7_2d": the right edge of that piece.
                            ' couleur_triangle() is called next and couleur is tested after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' The target spot is 30 px right of the anchor, with 10 px tolerance
                            ' on each axis. Example: anchor at Left 100, Top 200 and piece dropped
                            ' at Left 136, Top 195. Then |195−200| = 5 and |136−130| = 6, so the
                            ' piece snaps to Left 130, Top 200.
                            If Math.Abs(triangle44_5.Top - ctrl.Top) <= 10 And Math.Abs(triangle44_5.Left - (ctrl.Left + 30)) <= 10 Then
                                ' Only colour codes 2 or 4 on the anchor's right edge are
                                ' accepted. Any other code rejects at once, so a badly coloured
                                ' nearby anchor ends the method before the left and above attempts
                                ' are tried.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage() runs after chiffre is set to the same edge name,
                                    ' and chiffred is read right after it. The result is kept as
                                    ' the anchor's number for the first pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle44_5.Top = ctrl.Top
                                    triangle44_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, using the same flag
                                    ' this method reads on other pieces. The later rejection paths
                                    ' set Enabled back to True for this reason.
                                    triangle44_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This rejection leaves trg1 at 0 and exits before the counter
                                    ' block, so nothing is counted.
                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' partie droite ligne du milieu

        If trg1 = 1 Then
            ' This step runs only after an anchor snap. The piece now sits on exact coordinates,
            ' so its neighbours are matched by exact equality rather than by tolerance.
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The "g" edge of a piece to the right faces this piece's right
                                ' edge. Its number becomes chiffre3g, which is paired with
                                ' chiffre1d in the window.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle44_5.Left + 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then
                                    ' Colour 1 or 4 on the neighbour's left edge is accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with a side neighbour undoes the snap even
                                        ' though the anchor matched. The piece goes back, and
                                        ' Enabled is restored because the anchor step had disabled
                                        ' it.
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        triangle44_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' partie droite ligne du bas
        If trg1 = 1 Then
            ' A piece directly below has the same Left and a Top exactly 53 px greater. Its "h"
            ' edge faces this piece's bottom edge, chiffre1b.
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left Then
                                    ' Any colour code from 1 to 4 is accepted on the lower edge. A
                                    ' code outside that range, such as 0, rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        triangle44_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check runs over the odd suffixes 1, 3 and 5. If a placed piece with such a
        ' name sits exactly where triangle44_5 now is, the drop is undone. The name test stops the
        ' piece from colliding with itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                triangle44_5.Enabled = True
                                triangle44_5.Top = triangle44_2.Top
                                triangle44_5.Left = triangle44_2.Left
                                triangle44_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Compteur et envoi des chiffres

        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop. Timer2 is started and
            ' valide.Text is set to "1" before the window's fields are filled.
            Dim calcul_ As New calculseul
            calcul_.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' Operation codes map to signs: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the first pair's fields unset.
            If operation = 1 Then
                calcul_.chiffre1.Text = chiffre2d
                calcul_.chiffre2.Text = chiffre1g
                calcul_.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division, the value that compares greater goes first.
                ' Example: chiffre2d = 4 against chiffre1g = 3 shows "4 - 3". With chiffre2d = 2,
                ' it shows "3 - 2" instead.
                If chiffre2d > chiffre1g Then
                    calcul_.chiffre1.Text = chiffre2d
                    calcul_.chiffre2.Text = chiffre1g
                Else
                    calcul_.chiffre1.Text = chiffre1g
                    calcul_.chiffre2.Text = chiffre2d
                End If
                calcul_.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()

                ' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd =
                ' 0.7 gives 2.4, truncated to 2, which puts the piece's own number first.
                ' Randomize() reseeds before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul_.chiffre1.Text = chiffre2d
                    calcul_.chiffre2.Text = chiffre1g
                Else
                    calcul_.chiffre1.Text = chiffre1g
                    calcul_.chiffre2.Text = chiffre2d
                End If
                calcul_.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul_.chiffre1.Text = chiffre2d
                    calcul_.chiffre2.Text = chiffre1g
                Else
                    calcul_.chiffre1.Text = chiffre1g
                    calcul_.chiffre2.Text = chiffre2d
                End If
                calcul_.signe1.Text = ":"
            End If

            ' The second pair is filled only when a side neighbour matched. It follows the same
            ' operation rules, using chiffre3g and this piece's right number chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_.chiffre3.Text = chiffre3g
                    calcul_.chiffre4.Text = chiffre1d
                    calcul_.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_.chiffre3.Text = chiffre3g
                        calcul_.chiffre4.Text = chiffre1d
                    Else
                        calcul_.chiffre3.Text = chiffre1d
                        calcul_.chiffre4.Text = chiffre3g
                    End If
                    calcul_.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_.chiffre3.Text = chiffre3g
                        calcul_.chiffre4.Text = chiffre1d
                    Else
                        calcul_.chiffre3.Text = chiffre1d
                        calcul_.chiffre4.Text = chiffre3g
                    End If
                    calcul_.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_.chiffre3.Text = chiffre3g
                        calcul_.chiffre4.Text = chiffre1d
                    Else
                        calcul_.chiffre3.Text = chiffre1d
                        calcul_.chiffre4.Text = chiffre3g
                    End If
                    calcul_.signe2.Text = ":"
                End If
            End If

            ' The third pair uses the lower neighbour's number chiffre4h and this piece's bottom
            ' number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_.chiffre5.Text = chiffre4h
                    calcul_.chiffre6.Text = chiffre1b
                    calcul_.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul_.chiffre5.Text = chiffre4h
                        calcul_.chiffre6.Text = chiffre1b
                    Else
                        calcul_.chiffre5.Text = chiffre1b
                        calcul_.chiffre6.Text = chiffre4h
                    End If
                    calcul_.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_.chiffre5.Text = chiffre4h
                        calcul_.chiffre6.Text = chiffre1b
                    Else
                        calcul_.chiffre5.Text = chiffre1b
                        calcul_.chiffre6.Text = chiffre4h
                    End If
                    calcul_.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul_.chiffre5.Text = chiffre4h
                        calcul_.chiffre6.Text = chiffre1b

                    Else
                        calcul_.chiffre5.Text = chiffre1b
                        calcul_.chiffre6.Text = chiffre4h
                    End If
                    calcul_.signe3.Text = ":"
                End If

            End If

            ' Unmatched pairs are shown as "/", and their result box is disabled so that no answer
            ' can be entered.
            If trd1 = 0 Then
                calcul_.chiffre3.Text = "/"
                calcul_.chiffre4.Text = "/"
                calcul_.resultat2.Text = "/"
                calcul_.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_.chiffre5.Text = "/"
                calcul_.chiffre6.Text = "/"
                calcul_.resultat3.Text = "/"
                calcul_.resultat3.Enabled = False
            End If
            ' When only the anchor pair exists, the total field is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul_.total.Text = "/"
                calcul_.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active pair's m-labels are prefixed with
            ' nombrechiffre followed by " x".
            If chiffremultiple = 1 Then

                calcul_.m1.Text = nombrechiffre & " x"
                calcul_.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_.m3.Text = nombrechiffre & " x"
                    calcul_.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_.m5.Text = nombrechiffre & " x"
                    calcul_.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second attempt: snap to the left of a placed piece. It is reached only when no
        ' right-hand anchor was accepted.
        If trg1 = 0 Then
            'partie gauche ligne du haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's left edge ("g") faces this piece's right edge,
                                ' so chiffre2g is later paired with chiffre1d.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is 30 px left of the anchor. Example: anchor Left
                                ' 100, piece dropped at Left 64, |64−70| = 6, so the piece snaps
                                ' to Left 70.
                                If Math.Abs(triangle44_5.Top - ctrl.Top) <= 10 And Math.Abs(triangle44_5.Left - (ctrl.Left - 30)) <= 10 Then
                                    ' As with a right neighbour, left edges accept colours 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_5.Top = ctrl.Top
                                        triangle44_5.Left = ctrl.Left - 30
                                        triangle44_5.Enabled = False
                                        trg2 = 1
                                        ' This method sets gauche in this branch alone.
                                        gauche = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now left of its anchor, the side neighbour is looked for 30 px
            ' further left. Its right edge ("d") must be colour 2 or 4, and its number chiffre3d
            ' is paired with chiffre1g.
            If trg2 = 1 Then
                'partie droite ligne du haut
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'partie droite ligne du bas
            If trg2 = 1 Then
                ' The lower neighbour check repeats the first attempt's rule: same Left, Top + 53,
                ' any colour 1 to 4.
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' This is the same exact-position overlap test as in the first attempt, applied after
            ' the left snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                    triangle44_5.Enabled = True
                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left
                                    triangle44_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Compteur et envoi des chiffres
            If trg2 = 1 Then
                ' The window pairs the anchor's left number chiffre2g with this piece's right
                ' number chiffre1d.
                Dim calcul_ As New calculseul
                calcul_.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul_.chiffre1.Text = chiffre2g
                    calcul_.chiffre2.Text = chiffre1d
                    calcul_.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 5 against chiffre1d = 6 is not greater,
                    ' so "6 - 5" is shown.
                    If chiffre2g > chiffre1d Then
                        calcul_.chiffre1.Text = chiffre2g
                        calcul_.chiffre2.Text = chiffre1d
                    Else
                        calcul_.chiffre1.Text = chiffre1d
                        calcul_.chiffre2.Text = chiffre2g
                    End If
                    calcul_.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_.chiffre1.Text = chiffre2g
                        calcul_.chiffre2.Text = chiffre1d
                    Else
                        calcul_.chiffre1.Text = chiffre1d
                        calcul_.chiffre2.Text = chiffre2g
                    End If
                    calcul_.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_.chiffre1.Text = chiffre2g
                        calcul_.chiffre2.Text = chiffre1d
                    Else
                        calcul_.chiffre1.Text = chiffre1d
                        calcul_.chiffre2.Text = chiffre2g
                    End If
                    calcul_.signe1.Text = ":"
                End If

                ' impression des chiffres

                If trd2 = 1 Then
                    ' The second pair pairs the left neighbour's chiffre3d with this piece's left
                    ' number chiffre1g.
                    If operation = 1 Then
                        calcul_.chiffre3.Text = chiffre3d
                        calcul_.chiffre4.Text = chiffre1g
                        calcul_.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_.chiffre3.Text = chiffre3d
                            calcul_.chiffre4.Text = chiffre1g
                        Else
                            calcul_.chiffre3.Text = chiffre1g
                            calcul_.chiffre4.Text = chiffre3d
                        End If
                        calcul_.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_.chiffre3.Text = chiffre3d
                            calcul_.chiffre4.Text = chiffre1g
                        Else
                            calcul_.chiffre3.Text = chiffre1g
                            calcul_.chiffre4.Text = chiffre3d
                        End If
                        calcul_.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_.chiffre3.Text = chiffre3d
                            calcul_.chiffre4.Text = chiffre1g
                        Else
                            calcul_.chiffre3.Text = chiffre1g
                            calcul_.chiffre4.Text = chiffre3d
                        End If
                        calcul_.signe2.Text = ":"
                    End If

                End If

                ' The third pair is identical to the first attempt's. It reads chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_.chiffre5.Text = chiffre4h
                        calcul_.chiffre6.Text = chiffre1b
                        calcul_.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_.chiffre5.Text = chiffre4h
                            calcul_.chiffre6.Text = chiffre1b
                        Else
                            calcul_.chiffre5.Text = chiffre1b
                            calcul_.chiffre6.Text = chiffre4h
                        End If
                        calcul_.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_.chiffre5.Text = chiffre4h
                            calcul_.chiffre6.Text = chiffre1b
                        Else
                            calcul_.chiffre5.Text = chiffre1b
                            calcul_.chiffre6.Text = chiffre4h
                        End If
                        calcul_.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_.chiffre5.Text = chiffre4h
                            calcul_.chiffre6.Text = chiffre1b

                        Else
                            calcul_.chiffre5.Text = chiffre1b
                            calcul_.chiffre6.Text = chiffre4h
                        End If
                        calcul_.signe3.Text = ":"
                    End If

                End If

                ' As above, absent pairs become "/" and their result boxes are disabled.
                If trd2 = 0 Then
                    calcul_.chiffre3.Text = "/"
                    calcul_.chiffre4.Text = "/"
                    calcul_.resultat2.Text = "/"
                    calcul_.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul_.chiffre5.Text = "/"
                    calcul_.chiffre6.Text = "/"
                    calcul_.resultat3.Text = "/"
                    calcul_.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul_.total.Text = "/"
                    calcul_.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first attempt, gated on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then

                    calcul_.m1.Text = nombrechiffre & " x"
                    calcul_.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_.m3.Text = nombrechiffre & " x"
                        calcul_.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_.m5.Text = nombrechiffre & " x"
                        calcul_.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt: rest this piece on top of a placed piece. It runs only when neither side
        ' anchor was accepted.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "h" edge faces this piece's bottom edge, so
                                ' chiffre2h is later paired with chiffre1b.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' The expression is Top − ctrl.Top + 53, so the target Top is 53
                                ' px above the anchor. Example: anchor Top 200, piece dropped at
                                ' Top 145 gives 145 − 200 + 53 = −2, which is within 10, so the
                                ' piece snaps to Top 147.
                                If Math.Abs(triangle44_5.Top - ctrl.Top + 53) <= 10 And Math.Abs(triangle44_5.Left - ctrl.Left) <= 10 Then
                                    ' Any colour code from 1 to 4 is accepted on this edge, as in
                                    ' the other lower-edge checks.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle44_5.Top = ctrl.Top - 53
                                        triangle44_5.Left = ctrl.Left
                                        triangle44_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' partie droite ligne du milieu

            If trg3 = 1 Then
                ' A side neighbour on the left (Left − 30) is matched on its "d" edge with colour
                ' 2 or 4, and its number goes to chiffre3d.
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' partie droite ligne du bas
            If trg3 = 1 Then
                ' A side neighbour on the right (Left + 30) is matched on its "g" edge with colour
                ' 1 or 4. Its number goes to chiffre3g, and it sets the same trd3 flag as the
                ' left-side check.
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle44_5.Left + 30 = ctrl3.Left And triangle44_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the exact-position overlap test again, now after the snap above an anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                    triangle44_5.Enabled = True
                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left
                                    triangle44_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'envoi
            If trg3 = 1 Then
                ' The window pairs the anchor's number chiffre2h with this piece's bottom number
                ' chiffre1b.
                Dim calcul_ As New calculseul
                calcul_.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul_.chiffre1.Text = chiffre2h
                    calcul_.chiffre2.Text = chiffre1b
                    calcul_.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2h = 1 against chiffre1b = 2 is not greater,
                    ' so "2 - 1" is shown.
                    If chiffre2h > chiffre1b Then
                        calcul_.chiffre1.Text = chiffre2h
                        calcul_.chiffre2.Text = chiffre1b
                    Else
                        calcul_.chiffre1.Text = chiffre1b
                        calcul_.chiffre2.Text = chiffre2h
                    End If
                    calcul_.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_.chiffre1.Text = chiffre2h
                        calcul_.chiffre2.Text = chiffre1b
                    Else
                        calcul_.chiffre1.Text = chiffre1b
                        calcul_.chiffre2.Text = chiffre2h
                    End If
                    calcul_.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_.chiffre1.Text = chiffre2h
                        calcul_.chiffre2.Text = chiffre1b
                    Else
                        calcul_.chiffre1.Text = chiffre1b
                        calcul_.chiffre2.Text = chiffre2h
                    End If
                    calcul_.signe1.Text = ":"
                End If

                ' impression des chiffres

                If trd3 = 1 Then
                    ' The second pair is shown with chiffre3d and this piece's left number
                    ' chiffre1g.
                    If operation = 1 Then
                        calcul_.chiffre3.Text = chiffre3d
                        calcul_.chiffre4.Text = chiffre1g
                        calcul_.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_.chiffre3.Text = chiffre3d
                            calcul_.chiffre4.Text = chiffre1g
                        Else
                            calcul_.chiffre3.Text = chiffre1g
                            calcul_.chiffre4.Text = chiffre3d
                        End If
                        calcul_.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_.chiffre3.Text = chiffre3d
                            calcul_.chiffre4.Text = chiffre1g
                        Else
                            calcul_.chiffre3.Text = chiffre1g
                            calcul_.chiffre4.Text = chiffre3d
                        End If
                        calcul_.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_.chiffre3.Text = chiffre3d
                            calcul_.chiffre4.Text = chiffre1g
                        Else
                            calcul_.chiffre3.Text = chiffre1g
                            calcul_.chiffre4.Text = chiffre3d
                        End If
                        calcul_.signe2.Text = ":"
                    End If
                End If
                ' The third pair is gated on trh3, which this branch tests but does not set.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_.chiffre5.Text = chiffre4h
                        calcul_.chiffre6.Text = chiffre1b
                        calcul_.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_.chiffre5.Text = chiffre4h
                            calcul_.chiffre6.Text = chiffre1b
                        Else
                            calcul_.chiffre5.Text = chiffre1b
                            calcul_.chiffre6.Text = chiffre4h
                        End If
                        calcul_.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_.chiffre5.Text = chiffre4h
                            calcul_.chiffre6.Text = chiffre1b
                        Else
                            calcul_.chiffre5.Text = chiffre1b
                            calcul_.chiffre6.Text = chiffre4h
                        End If
                        calcul_.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_.chiffre5.Text = chiffre4h
                            calcul_.chiffre6.Text = chiffre1b

                        Else
                            calcul_.chiffre5.Text = chiffre1b
                            calcul_.chiffre6.Text = chiffre4h
                        End If
                        calcul_.signe3.Text = ":"
                    End If

                End If

                ' Missing pairs are filled with "/" and their result boxes disabled, as in the
                ' other attempts.
                If trd3 = 0 Then
                    calcul_.chiffre3.Text = "/"
                    calcul_.chiffre4.Text = "/"
                    calcul_.resultat2.Text = "/"
                    calcul_.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul_.chiffre5.Text = "/"
                    calcul_.chiffre6.Text = "/"
                    calcul_.resultat3.Text = "/"
                    calcul_.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul_.total.Text = "/"
                    calcul_.total.Enabled = False
                End If

                ' The multiplier labels follow the same per-pair rule as in the other two
                ' attempts.
                If chiffremultiple = 1 Then

                    calcul_.m1.Text = nombrechiffre & " x"
                    calcul_.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_.m3.Text = nombrechiffre & " x"
                        calcul_.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_.m5.Text = nombrechiffre & " x"
                        calcul_.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' The counter rises once per accepted drop, whichever attempt succeeded, and is shown in
        ' compteur. Rejections that exit early never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' When no anchor was found at all, the piece goes back to triangle44_2's position. Enabled
        ' is left unchanged because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_5.Top = triangle44_2.Top
            triangle44_5.Left = triangle44_2.Left
        End If

    End Sub

End Class
