' Handles releasing the draggable tile triangle9_1 on Panel1: a right-button release swaps it for
' triangle9_2, and any other release tries three placements in turn against placed (disabled)
' tiles whose second index is even. These are snapping to the right of an anchor, then to its
' left, then above it. A placement needs the anchor's colour code from couleur_triangle to match,
' then snaps and disables the tile, checks further neighbours at exact pixel offsets, and rejects
' overlap with placed odd-indexed tiles. A successful drop opens a new calculseul form showing
' pairs of touching edge numbers with the sign chosen by operation, and adds one to
' compteurtriangle. Any rejection puts the tile back at triangle9_2's position, and all exchange
' runs through class-level fields (couleur1, couleur, chiffre and the trg/trd/trh flags), so the
' call order set/call/read matters throughout.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right button swaps this tile for triangle9_2 and brings it to the front; the drop checks
    ''' below do not run for triangle9_1.
    ''' </summary>
    Private Sub triangle9_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_1.MouseUpEvent

        ' Button value 2 is the right button in this event's numbering. It ends the handler before
        ' any drop check, so placement logic below runs for every other button value, not only the
        ' left one.
        If e.button = 2 Then
            triangle9_1.Visible = False
            triangle9_2.Visible = True

            triangle9_2.BringToFront()
            Exit Sub
        End If


        ' Only a left-button release clears _mouseDown; the checks that follow do not depend on
        ' it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'TRIANGLE GAUCHE

        trg1 = 0
        ' Nine flags, one triple per placement mode (suffix 1 = tile right of anchor, 2 = tile
        ' left of anchor, 3 = tile above anchor). trg marks the snap, trd a matching side
        ' neighbour, trh a matching neighbour below. They are not declared in this method, so they
        ' are cleared first to keep results of an earlier drop from leaking into this one.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own edge numbers, fixed for triangle9_1: 4 on the g side, 9 on the d side, 5
        ' on the bottom. They are the second operand of each row written to the calculseul form.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 5

        ' Walk every name triangle1_2 … triangle61_6 with an even second index (183 names). For
        ' each name the whole Panel1.Controls collection is scanned, and the scan does not stop on
        ' a match, so a later matching anchor can move the tile again.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are treated as placed tiles, the same state this
                        ' method gives triangle9_1 when it snaps. Only those whose Top lies above
                        ' socle1.Top minus the height of triangle1_1 can serve as the anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the index suffix. Example: "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read only
                            ' after it, so the test below refers to this anchor's colour code.
                            couleur_triangle()

                            ' Tolerance window of ±10 pixels around the spot 30 pixels right of
                            ' the anchor. Example: anchor at Left 100, Top 200, tile dropped at
                            ' Left 135, Top 195: 135 − 130 = 5 and 195 − 200 = −5 both fall in
                            ' range, so the tile snaps to Left 130, Top 200.
                            If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And triangle9_1.Left - (ctrl.Left + 30) <= 10 And triangle9_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 2 and 4 accept this side. A close anchor with any
                                ' other code rejects the whole drop at once, before any other
                                ' anchor is tried.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre names the anchor field, chiffrage() is then called,
                                    ' and its result is read back from chiffred; that value is the
                                    ' anchor's number on the shared edge and the first operand of
                                    ' the form's first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' searches below use exact equality instead of a tolerance
                                    ' window.
                                    triangle9_1.Top = ctrl.Top
                                    triangle9_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same state the scans
                                    ' in this method require of anchors and neighbours.
                                    triangle9_1.Enabled = False
                                    trg1 = 1

                                Else

                                    ' Rejected: the tile goes back to triangle9_2's position, and
                                    ' the method ends with no form and no counter change.
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next


            Next
        Next
        ' Runs only after a snap in this mode. It looks for a placed tile exactly 30 pixels right
        ' of the snapped tile at the same Top, whose g code must be 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match, no ±10 window, because triangle9_1 now sits on a
                                ' snapped position; a neighbour placed off-grid by even one pixel
                                ' is ignored rather than rejected.
                                If triangle9_1.Left + 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then
                                    ' An adjacent tile with the wrong code rejects the drop; a
                                    ' matching one stores its number in chiffre3g and sets trd1 so
                                    ' the form gets a second row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing a snap has to re-enable the tile as well as move
                                        ' it, since the snap above disabled it; otherwise it would
                                        ' stay frozen away from the grid.
                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left
                                        triangle9_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Neighbour below: a placed tile exactly 53 pixels under the snapped tile at the same
        ' Left, whose h code must be 1 or 4; its number goes to chiffre4h and trh1 marks the third
        ' row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical spacing this code uses between stacked tiles,
                                ' the same offset mode 3 applies when snapping above an anchor.
                                If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left
                                        triangle9_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap test against placed tiles with odd second index 1, 3 or 5 at exactly the tile's
        ' position. It runs whether or not a snap happened, and a hit undoes the drop before any
        ' form opens.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle9_1 from matching itself, since it
                            ' belongs to the odd-indexed names scanned here.
                            If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                triangle9_1.Enabled = True
                                triangle9_1.Top = triangle9_2.Top
                                triangle9_1.Left = triangle9_2.Left
                                triangle9_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' A new calculseul instance is created and shown on each successful mode 1 drop, then its
        ' labels are filled; earlier forms are not closed here.
        If trg1 = 1 Then


            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives ":". Any
            ' other value leaves chiffre1, chiffre2 and signe1 as the form had them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g

                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" and ":" the operand that compares greater with > is shown first.
                ' Example: chiffre2d = 3 against chiffre1g = 4 takes the Else branch and shows 4
                ' then 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2.
                ' Example: Rnd() = 0.7 gives Int(2.4) = 2, so chiffre1g is shown first; for "x"
                ' only the display order changes.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If


                calculseul1.signe1.Text = ":"


            End If

            ' Second row (chiffre3, chiffre4, signe2) pairs the right neighbour's chiffre3g with
            ' this tile's chiffre1d under the same sign and ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = ":"


                End If

            End If

            ' Third row (chiffre5, chiffre6, signe3) pairs the lower neighbour's chiffre4h with
            ' this tile's chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If


                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If


                    calculseul1.signe3.Text = ":"

                End If

            End If

            ' A row with no matching neighbour shows "/" in its operands and result and disables
            ' its result control.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If
            ' With neither extra row the total is also shown as "/" and disabled, leaving only the
            ' first row active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand gets a prefix label of nombrechiffre
            ' followed by " x"; m3–m6 are written only for rows that have a neighbour.
            If chiffremultiple = 1 Then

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

            End If

        End If
        ' Mode 2 runs only if mode 1 did not snap. The tile now belongs 30 pixels left of an
        ' anchor, and the anchor's g code must be 3 or 4.
        If trg1 = 0 Then

            'TRIANGLE DROIT
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Window centred 30 pixels left of the anchor. Example: anchor at
                                ' Left 100, Top 200, tile at Left 64, Top 208: 64 − 70 = −6 and
                                ' 208 − 200 = 8 are in range, so it snaps to Left 70, Top 200.
                                If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And triangle9_1.Left - (ctrl.Left - 30) <= 10 And triangle9_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g-side number becomes the first operand in
                                        ' this mode, paired later with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle9_1.Top = ctrl.Top
                                        triangle9_1.Left = ctrl.Left - 30
                                        triangle9_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' Neighbour on the far side: a placed tile exactly 30 pixels left of the snapped tile
            ' at the same Top, with d code 2 or 4; its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            ' Re-enable on rejection, because the snap above
                                            ' disabled the tile.
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same below-neighbour search as mode 1: exactly 53 pixels down, same Left, h code 1
            ' or 4, filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap test as mode 1, applied to the mode 2 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left
                                    triangle9_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Form rows for mode 2: chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then
            ' chiffre4h with chiffre1b, with the sign and ordering rules of mode 1.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()

                If operation = 1 Then

                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d

                    calculseul1.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' Greater operand first for "-", as in mode 1.
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If

                    calculseul1.signe1.Text = "-"


                ElseIf operation = 3 Then
                    ' Random display order for "x", drawn as in mode 1 (result 1 or 2).
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If

                    calculseul1.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If

                    calculseul1.signe1.Text = ":"


                End If

                ' Second row appears only when the left neighbour matched in this mode.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If

                        calculseul1.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If


                        calculseul1.signe2.Text = ":"


                    End If

                End If

                ' Third row appears only when the neighbour below matched in this mode.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If

                        calculseul1.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If


                        calculseul1.signe3.Text = ":"

                    End If

                End If

                ' Unmatched rows are blanked with "/" and their result controls disabled, exactly
                ' as in mode 1.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' Multiplier prefixes as in mode 1, limited to rows that are active.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If
        ' Mode 3 runs only if neither side mode snapped. The tile belongs 53 pixels above an
        ' anchor at the same Left, and the anchor's h code must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            'TRIANGLE bas
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The + 53 shifts the target to 53 pixels above the anchor.
                                ' Example: anchor at Top 300, Left 100, tile at Top 240, Left 104:
                                ' 240 − 300 + 53 = −7 and 104 − 100 = 4 are in range, so it snaps
                                ' to Top 247, Left 100.
                                If triangle9_1.Top - ctrl.Top + 53 <= 10 And triangle9_1.Top - ctrl.Top + 53 >= -10 And triangle9_1.Left - ctrl.Left <= 10 And triangle9_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h-side number becomes the first operand in
                                        ' this mode, paired later with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle9_1.Top = ctrl.Top - 53
                                        triangle9_1.Left = ctrl.Left
                                        triangle9_1.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' Side neighbour exactly 30 pixels to the left at the same Top with d code 2 or 4,
            ' stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Side neighbour exactly 30 pixels to the right at the same Top with g code 3 or 4,
            ' stored in chiffre3g; it sets trd3, the same flag as the left-side search.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle9_1.Left + 30 = ctrl3.Left And triangle9_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap test as the other modes, applied to the mode 3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left
                                    triangle9_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Form rows for mode 3: chiffre2h with chiffre1b first, then chiffre3d with chiffre1g,
            ' then chiffre4h with chiffre1b, under the same sign and ordering rules.
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()

                If operation = 1 Then

                    calculseul1.chiffre1.Text = chiffre2h
                    calculseul1.chiffre2.Text = chiffre1b

                    calculseul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If

                    calculseul1.signe1.Text = "-"


                ElseIf operation = 3 Then

                    ' Random display order for "x", as in the other modes.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If


                    calculseul1.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If


                    calculseul1.signe1.Text = ":"


                End If

                ' Second row appears when trd3 was set by either side search above.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If


                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If

                        calculseul1.signe2.Text = ":"


                    End If

                End If

                ' Third row appears only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If

                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If

                        calculseul1.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If


                        calculseul1.signe3.Text = ":"

                    End If

                End If

                ' Unmatched rows are blanked with "/" and their result controls disabled, as in
                ' the other modes.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' Multiplier prefixes as in the other modes, limited to active rows.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' A snap in any mode counts as one more placed tile, shown in compteur. Drops that ended
        ' through Exit Sub never reach this point, so rejected or overlapping drops are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No mode snapped: the tile returns to triangle9_2's position. Enabled is left unchanged,
        ' as nothing disabled it during this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_1.Top = triangle9_2.Top
            triangle9_1.Left = triangle9_2.Left

        End If


    End Sub

End Class
