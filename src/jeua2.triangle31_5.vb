' Handles the mouse release on the tile triangle31_5. A right click swaps it for triangle31_6; any
' other release tries to attach it to a tile already fixed on Panel1. There are three attempts,
' tried in order: beside an anchor on the anchor's right, then on the anchor's left, then directly
' above an anchor. Each later attempt runs only if the earlier ones snapped nothing. Every attempt
' compares colour codes read through couleur_triangle and numbers read through chiffrage, and both
' pass their data through shared fields. An accepted drop opens a calculseul form with up to three
' operations built from the tile's edge numbers, then raises the placed-tile counter. A mismatch
' or overlap returns the tile to triangle31_2's position and leaves the handler.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler keeps no local state between calls: the trg/trd/trh flags, the chiffre fields,
    ''' couleur and the counter are all class fields shared with other handlers. Every Exit Sub
    ''' below puts the tile back at triangle31_2's Top and Left and skips the counter update at the
    ''' end, so a rejected drop is never counted.
    ''' </summary>
    Private Sub triangle31_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_5.MouseUpEvent
        ' A right click swaps this tile for triangle31_6 and returns, so the placement checks below
        ' do not run.
        If e.button = vbRightButton Then
            triangle31_5.Visible = False
            triangle31_6.Visible = True
            ' BringToFront raises triangle31_6 to the top of its container's z-order, so it is
            ' drawn over any tile it overlaps after the swap.
            triangle31_6.BringToFront()
            Exit Sub

        End If
        ' _mouseDown is cleared only for the left button. A release of any other non-right button
        ' still runs the placement checks with _mouseDown unchanged.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If
        ' These flags persist between events, so they must be cleared before any check. trgN marks
        ' that attempt N snapped the tile to an anchor. trdN and trhN mark that the later
        ' neighbour checks of that attempt matched. They decide which attempts run and which rows
        ' of the form are filled.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The tile's own edge numbers. Judging by where neighbours sit in the checks below,
        ' chiffre1g faces a tile on its left, chiffre1d a tile on its right and chiffre1b a tile
        ' 53 pixels below or above. Each one is paired with the touching neighbour's number in the
        ' forms.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 2



        ' Attempt 1 looks for an anchor such that this tile fits 30 pixels to the anchor's right.
        ' Candidate names triangleA_B are built for A from 1 to 61 and B in 2, 4, 6, and each name
        ' is compared against every control in Panel1. Every candidate therefore costs a full pass
        ' over the panel's controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be fixed, meaning disabled. Its Top must also lie
                        ' above socle1.Top minus one tile height, taken from triangle1_1.Height.
                        ' Only these anchor searches apply that height test; the neighbour
                        ' searches below accept any disabled tile.
                        Dim triangle_fini As Boolean = (Not ctrl.Enabled) And ctrl.Top < (socle1.Top - triangle1_1.Height)
                        If triangle_fini Then
                            ' Mid starting at position 9 drops the eight characters of "triangle".
                            ' So "triangle12_4" yields "12_4", and couleur1 becomes "coul12_4d".
                            ' The result of couleur_triangle is read back from the shared field
                            ' couleur, so couleur1 must be set before each call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap tolerance is plus or minus 10 pixels on each axis around
                            ' the slot at anchor Left + 30, same Top. Example: an anchor at Left
                            ' 100, Top 200 and this tile at Left 135, Top 205 give 135 − 130 = 5
                            ' and 205 − 200 = 5. Both are inside the tolerance, so the tile snaps
                            ' to Left 130, Top 200.
                            Dim triangle_proche As Boolean = (triangle31_5.Top - ctrl.Top <= 10) And (triangle31_5.Top - ctrl.Top >= -10) And (triangle31_5.Left - (ctrl.Left + 30) <= 10) And (triangle31_5.Left - (ctrl.Left + 30) >= -10)
                            If triangle_proche Then
                                ' Only codes 3 or 4 on the anchor's "d" key accept the tile. A
                                ' near drop with any other code rejects the release at once, and
                                ' attempts 2 and 3 are never tried.
                                Dim triangle_clic As Boolean = (couleur = 3) Or (couleur = 4)
                                If triangle_clic Then
                                    ' The same key is handed to chiffrage through chiffre. The
                                    ' value it leaves in chiffred is copied into chiffre2d, which
                                    ' the form section below reads as the anchor's number.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour and
                                    ' overlap checks below compare positions with strict equality,
                                    ' not with the ±10 tolerance. Disabling the tile marks it as
                                    ' fixed, which is the same test this handler applies to every
                                    ' other tile.
                                    triangle31_5.Top = ctrl.Top
                                    triangle31_5.Left = ctrl.Left + 30
                                    triangle31_5.Enabled = False
                                    ' The scan is not left after a snap. Remaining candidates are
                                    ' still compared, now against the tile's snapped position.
                                    trg1 = 1
                                Else
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' Second check of attempt 1: a fixed tile exactly 30 pixels to the right at the same Top
        ' touches this tile's right side. No tolerance is used, because the tile was just snapped
        ' to an exact slot.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            Dim triangle_fini As Boolean = (Not ctrl2.Enabled)
                            If triangle_fini Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Here triangle_proche is the exact position test and
                                ' triangle_clic the colour test. The neighbour's "g" key must give
                                ' code 1 or 4.
                                Dim triangle_proche As Boolean = (triangle31_5.Left + 30 = ctrl2.Left) And (triangle31_5.Top = ctrl2.Top)
                                If triangle_proche Then
                                    Dim triangle_clic As Boolean = (couleur = 1) Or (couleur = 4)
                                    If triangle_clic Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg is the value chiffrage leaves for a "g" key. It
                                        ' becomes chiffre3g and is paired with this tile's
                                        ' chiffre1d in the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the whole placement, even
                                        ' though trg1 is already 1. The tile goes back to
                                        ' triangle31_2's position and is re-enabled so it can be
                                        ' dragged again. The Exit Sub skips the form and the
                                        ' counter.
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        triangle31_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check of attempt 1: a fixed tile 53 pixels lower at the same Left sits under this
        ' tile. Its "h" key must give code 2 or 4, and its number goes into chiffre4h to be paired
        ' with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            Dim triangle_fini As Boolean = (Not ctrl3.Enabled)
                            If triangle_fini Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                Dim triangle_proche As Boolean = (triangle31_5.Top + 53 = ctrl3.Top) And (triangle31_5.Left = ctrl3.Left)
                                If triangle_proche Then
                                    Dim triangle_clic As Boolean = (couleur = 2) Or (couleur = 4)
                                    If triangle_clic Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        triangle31_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: a fixed odd-numbered tile (suffix 1, 3 or 5) at exactly the same Top and
        ' Left means the slot is already taken, so the tile is sent back. The name test is needed
        ' because triangle31_5 has an odd suffix itself and is disabled after a snap. Without it,
        ' the tile would match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        Dim triangle_fini As Boolean = (Not ctrl4.Enabled)
                        If triangle_fini Then
                            Dim fini1 As Boolean = (triangle31_5.Top = ctrl4.Top) And (triangle31_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle31_5")
                            If fini1 Then
                                triangle31_5.Enabled = True
                                triangle31_5.Top = triangle31_2.Top
                                triangle31_5.Left = triangle31_2.Left
                                triangle31_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This section runs only for a placement that survived the neighbour and overlap checks. A
        ' new calculseul form is shown, and its first row is built from the anchor's number. The
        ' value of operation picks the sign written into signe1: 1 gives "+", 2 gives "-", 3 gives
        ' "x" and 4 gives ":". Any other value leaves the row's labels untouched.
        If trg1 = 1 Then
            Dim form1 As New calculseul
            form1.Show()

            If operation = 1 Then
                form1.chiffre1.Text = chiffre2d
                form1.chiffre2.Text = chiffre1g
                form1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division, the operand that compares greater is written
                ' first. With chiffre2d at 5 and chiffre1g at 2, the row reads 5 - 2. On a tie the
                ' else branch puts chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    form1.chiffre1.Text = chiffre2d
                    form1.chiffre2.Text = chiffre1g
                Else
                    form1.chiffre1.Text = chiffre1g
                    form1.chiffre2.Text = chiffre2d
                End If
                form1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Because Rnd returns a value in [0, 1), Int(2 *
                ' Rnd() + 1) is always 1 or 2. This coin flip only chooses which operand is shown
                ' first, since the product is the same either way.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    form1.chiffre1.Text = chiffre2d
                    form1.chiffre2.Text = chiffre1g
                Else
                    form1.chiffre1.Text = chiffre1g
                    form1.chiffre2.Text = chiffre2d
                End If
                form1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    form1.chiffre1.Text = chiffre2d
                    form1.chiffre2.Text = chiffre1g
                Else
                    form1.chiffre1.Text = chiffre1g
                    form1.chiffre2.Text = chiffre2d
                End If
                form1.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's chiffre3g with this tile's chiffre1d. It
            ' uses the same ordering rules per operation as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    form1.chiffre3.Text = chiffre3g
                    form1.chiffre4.Text = chiffre1d
                    form1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form1.chiffre3.Text = chiffre3g
                        form1.chiffre4.Text = chiffre1d
                    Else
                        form1.chiffre3.Text = chiffre1d
                        form1.chiffre4.Text = chiffre3g
                    End If
                    form1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form1.chiffre3.Text = chiffre3g
                        form1.chiffre4.Text = chiffre1d
                    Else
                        form1.chiffre3.Text = chiffre1d
                        form1.chiffre4.Text = chiffre3g
                    End If
                    form1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form1.chiffre3.Text = chiffre3g
                        form1.chiffre4.Text = chiffre1d
                    Else
                        form1.chiffre3.Text = chiffre1d
                        form1.chiffre4.Text = chiffre3g
                    End If
                    form1.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, again with the
            ' larger operand first for subtraction and division.
            If trh1 = 1 Then
                If operation = 1 Then
                    form1.chiffre5.Text = chiffre4h
                    form1.chiffre6.Text = chiffre1b
                    form1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form1.chiffre5.Text = chiffre4h
                        form1.chiffre6.Text = chiffre1b
                    Else
                        form1.chiffre5.Text = chiffre1b
                        form1.chiffre6.Text = chiffre4h
                    End If
                    form1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form1.chiffre5.Text = chiffre4h
                        form1.chiffre6.Text = chiffre1b
                    Else
                        form1.chiffre5.Text = chiffre1b
                        form1.chiffre6.Text = chiffre4h
                    End If
                    form1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form1.chiffre5.Text = chiffre4h
                        form1.chiffre6.Text = chiffre1b
                    Else
                        form1.chiffre5.Text = chiffre1b
                        form1.chiffre6.Text = chiffre4h
                    End If
                    form1.signe3.Text = ":"
                End If
            End If
            '-----------------------------------------------------------------
            If trd1 = 0 Then
                ' A row without a matched neighbour shows "/" in both operand labels and in its
                ' result box. The result box is then disabled, so only the rows built above can be
                ' answered.
                form1.chiffre3.Text = "/"
                form1.chiffre4.Text = "/"
                form1.resultat2.Text = "/"
                form1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form1.chiffre5.Text = "/"
                form1.chiffre6.Text = "/"
                form1.resultat3.Text = "/"
                form1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, that is, when the
            ' form holds just the anchor row.
            If trd1 = 0 And trh1 = 0 Then
                form1.total.Text = "/"
                form1.total.Enabled = False
            End If
            '---------------multiplication
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand label of a filled row gets a prefix
                ' showing nombrechiffre followed by " x". Prefixes of unused rows are not written
                ' here.
                form1.m1.Text = CStr(nombrechiffre) + " x"
                form1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    form1.m3.Text = CStr(nombrechiffre) + " x"
                    form1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    form1.m5.Text = CStr(nombrechiffre) + " x"
                    form1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If


        ' Attempt 2 runs only when attempt 1 snapped nothing. It looks for an anchor such that
        ' this tile fits 30 pixels to the anchor's left, meaning the tile's right side touches the
        ' anchor.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            Dim triangle_fini As Boolean = (Not ctrl.Enabled) And ctrl.Top < (socle1.Top - triangle1_1.Height)
                            If triangle_fini Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target slot is anchor Left − 30. Example: an anchor at Left
                                ' 100, Top 200 and the tile at Left 62, Top 195 give 62 − 70 = −8
                                ' and 195 − 200 = −5. Both are within ±10, so the tile snaps to
                                ' Left 70, Top 200.
                                Dim triangle_proche As Boolean = (triangle31_5.Top - ctrl.Top <= 10) And (triangle31_5.Top - ctrl.Top >= -10) And (triangle31_5.Left - (ctrl.Left - 30) <= 10) And (triangle31_5.Left - (ctrl.Left - 30) >= -10)
                                If triangle_proche Then
                                    ' The anchor's "g" key must give code 1 or 4. Any other code
                                    ' near the slot rejects the drop and skips attempt 3.
                                    Dim triangle_clic As Boolean = (couleur = 1) Or (couleur = 4)
                                    If triangle_clic Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_5.Top = ctrl.Top
                                        triangle31_5.Left = ctrl.Left - 30
                                        triangle31_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt, and this
                                        ' handler never reads it back.
                                        gauche = 1
                                    Else
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour on the far left, exactly 30 pixels left at the same Top, touches this
            ' tile's left side. Here triangle_clic holds the position test and triangle_gagne the
            ' colour test: the "d" key must give 3 or 4. Its number becomes chiffre3d and is
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                Dim triangle_fini As Boolean = (Not ctrl2.Enabled)
                                If triangle_fini Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    Dim triangle_clic As Boolean = (triangle31_5.Left - 30 = ctrl2.Left) And (triangle31_5.Top = ctrl2.Top)
                                    If triangle_clic Then
                                        Dim triangle_gagne As Boolean = (couleur = 3) Or (couleur = 4)
                                        If triangle_gagne Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The lower-neighbour check matches attempt 1 exactly, except that it records its
            ' success in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                Dim triangle_fini As Boolean = (Not ctrl3.Enabled)
                                If triangle_fini Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    Dim triangle_proche As Boolean = (triangle31_5.Top + 53 = ctrl3.Top) And (triangle31_5.Left = ctrl3.Left)
                                    If triangle_proche Then
                                        Dim triangle_clic As Boolean = (couleur = 2) Or (couleur = 4)
                                        If triangle_clic Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap test as in attempt 1, run against the left-side slot the
            ' tile now occupies.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            Dim triangle_fini As Boolean = (Not ctrl4.Enabled)
                            If triangle_fini Then
                                Dim fini2 As Boolean = (triangle31_5.Top = ctrl4.Top) And (triangle31_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle31_5")
                                If fini2 Then
                                    triangle31_5.Enabled = True
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    triangle31_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the anchor's chiffre2g with this tile's chiffre1d, because the
            ' anchor touches the tile's right side. The optional rows pair chiffre3d with
            ' chiffre1g and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim form2 As New calculseul
                form2.Show()
                '----------------------------------
                If operation = 1 Then
                    form2.chiffre1.Text = chiffre2g
                    form2.chiffre2.Text = chiffre1d
                    form2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = ":"
                    '----------------------------------
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre3.Text = chiffre3d
                        form2.chiffre4.Text = chiffre1g
                        form2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre5.Text = chiffre4h
                        form2.chiffre6.Text = chiffre1b
                        form2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    form2.chiffre3.Text = "/"
                    form2.chiffre4.Text = "/"
                    form2.resultat2.Text = "/"
                    form2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form2.chiffre5.Text = "/"
                    form2.chiffre6.Text = "/"
                    form2.resultat3.Text = "/"
                    form2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    form2.total.Text = "/"
                    form2.total.Enabled = False
                End If
                '------------------------------------
                If chiffremultiple = 1 Then
                    form2.m1.Text = CStr(nombrechiffre) + " x"
                    form2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        form2.m3.Text = CStr(nombrechiffre) + " x"
                        form2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        form2.m5.Text = CStr(nombrechiffre) + " x"
                        form2.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If

        End If
        'triangle 3

        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only if neither side attempt snapped. The tile is sought directly
            ' above an anchor: 53 pixels higher at the same Left. The anchor's "h" key must give
            ' code 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            Dim triangle_fini As Boolean = (Not ctrl.Enabled) And ctrl.Top < (socle1.Top - triangle1_1.Height)
                            If triangle_fini Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 100 and the tile at Top 250,
                                ' Left 95 give (250 − 300) + 53 = 3 and 95 − 100 = −5. Both are
                                ' within ±10, so the tile snaps to Top 247, Left 100.
                                Dim triangle_proche As Boolean = ((triangle31_5.Top - ctrl.Top) + 53 <= 10) And ((triangle31_5.Top - ctrl.Top) + 53 >= -10) And (triangle31_5.Left - ctrl.Left <= 10) And (triangle31_5.Left - ctrl.Left >= -10)
                                If triangle_proche Then
                                    Dim triangle_clic As Boolean = (couleur = 2) Or (couleur = 4)
                                    If triangle_clic Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle31_5.Top = ctrl.Top - 53
                                        triangle31_5.Left = ctrl.Left
                                        triangle31_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours of the tile resting on the anchor: a fixed tile exactly 30 pixels to
            ' the left must give code 3 or 4 on its "d" key. Its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                Dim triangle_fini As Boolean = (Not ctrl2.Enabled)
                                If triangle_fini Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    Dim triangle_clic As Boolean = (triangle31_5.Left - 30 = ctrl2.Left) And (triangle31_5.Top = ctrl2.Top)
                                    If triangle_clic Then
                                        Dim triangle_gagne As Boolean = (couleur = 3) Or (couleur = 4)
                                        If triangle_gagne Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A fixed tile exactly 30 pixels to the right must give code 1 or 4 on its "g" key,
            ' and its number goes into chiffre3g. This check and the left-side one both set the
            ' single flag trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                Dim triangle_fini As Boolean = (Not ctrl3.Enabled)
                                If triangle_fini Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    Dim triangle_clic As Boolean = (triangle31_5.Left + 30 = ctrl3.Left) And (triangle31_5.Top = ctrl3.Top)
                                    If triangle_clic Then
                                        Dim triangle_gagne As Boolean = (couleur = 1) Or (couleur = 4)
                                        If triangle_gagne Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap test, applied at the slot above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            Dim triangle_fini As Boolean = (Not ctrl4.Enabled)
                            If triangle_fini Then
                                Dim fini3 As Boolean = (triangle31_5.Top = ctrl4.Top) And (triangle31_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle31_5")
                                If fini3 Then
                                    triangle31_5.Enabled = True
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    triangle31_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's chiffre2h with chiffre1b, since the anchor lies
            ' against this tile's bottom edge. The second row, when trd3 is set, always reads
            ' chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim form3 As New calculseul
                form3.Show()

                If operation = 1 Then
                    form3.chiffre1.Text = chiffre2h
                    form3.chiffre2.Text = chiffre1b
                    form3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        form3.chiffre3.Text = chiffre3d
                        form3.chiffre4.Text = chiffre1g
                        form3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = ":"
                    End If
                End If

                ' The third row follows the same pattern as the lower-neighbour rows of the other
                ' attempts, pairing chiffre4h with chiffre1b under the trh3 flag.
                If trh3 = 1 Then
                    If operation = 1 Then
                        form3.chiffre5.Text = chiffre4h
                        form3.chiffre6.Text = chiffre1b
                        form3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are filled with "/" and their result boxes are disabled, just as in
                ' the other two forms.
                If trd3 = 0 Then
                    form3.chiffre3.Text = "/"
                    form3.chiffre4.Text = "/"
                    form3.resultat2.Text = "/"
                    form3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    form3.chiffre5.Text = "/"
                    form3.chiffre6.Text = "/"
                    form3.resultat3.Text = "/"
                    form3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then


                    form3.total.Text = "/"
                    form3.total.Enabled = False
                End If

                '-----------------------multiplication

                If chiffremultiple = 1 Then
                    form3.m1.Text = CStr(nombrechiffre) + " x"
                    form3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        form3.m3.Text = CStr(nombrechiffre) + " x"
                        form3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        form3.m5.Text = CStr(nombrechiffre) + " x"
                        form3.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If


            End If
        End If
        ' The counter rises by one for each accepted drop. At most one of trg1, trg2 and trg3 can
        ' be 1 per call, because each later attempt runs only when the earlier ones set nothing.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
        ' A release that matched no anchor at all, including one far from every tile, returns the
        ' tile to triangle31_2's position. In that case this call has not disabled the tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_5.Top = triangle31_2.Top
            triangle31_5.Left = triangle31_2.Left
        End If
    End Sub
End Class
