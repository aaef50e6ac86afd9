' Decides where a released puzzle tile may rest and builds the arithmetic exercise tied to its new
' neighbours, working entirely through form-level fields shared with other handlers. Placed tiles
' are recognised only by Enabled = False and are found by rebuilding control names and scanning
' Panel1's controls. Each edge test first writes a key into couleur1, calls couleur_triangle, then
' reads couleur; each accepted edge writes a key into chiffre, calls chiffrage, then reads
' chiffred, chiffreg or chiffreb, so those assignments must stay ahead of their calls. The trg,
' trd and trh flags record which edges matched and later decide which rows of the calculseul form
' are filled.
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Permissions
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Media
Imports System.IO.Ports
Imports System.Net.Sockets
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of tile triangle41_6. A right click swaps it for triangle41_1. On every
    ''' other release it tries to snap the tile next to a placed tile, in three ways tried in order:
    ''' right of a tile, left of a tile, then below a tile. It opens an exercise for each touching
    ''' edge and counts the tile. Any colour mismatch or overlap sends it back to triangle41_1's
    ''' position and leaves the sub at once.
    ''' </summary>
    Private Sub triangle41_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_6.MouseUpEvent
        ' Right button hides this tile and shows triangle41_1 in its place, on top of other
        ' controls. The snap logic below does not run for this release.
        If e.button = 2 Then
            ' The tile is swapped out before any flag below is reset, so the shared trg, trd and
            ' trh values from the previous release are left as they were.
            triangle41_6.Visible = False
            triangle41_1.Visible = True
            triangle41_1.BringToFront()
            Exit Sub
        End If
        ' A left release clears the shared _mouseDown flag; any other button value leaves it
        ' untouched but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine match flags are form fields, so they are zeroed on every release; otherwise a
        ' match from an earlier drop would add rows to this drop's exercise.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this tile's own edges: g is 1, d is 1 and h is 5. Each is paired with
        ' the neighbour's number on the edge it touches, e.g. snapping right of a tile pairs that
        ' tile's d-edge number with chiffre1g.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 5
        ' First attempt: anchor to the right of a placed tile. Only odd-suffix names (_1, _3, _5)
        ' of indexes 1 to 61 serve as anchors, and each name costs a full scan of Panel1's
        ' controls, so one pass makes 183 scans.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Names are rebuilt from the loop counters, e.g. a = 12 and b = 3 give
                ' "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be placed (disabled), and the dropped tile's Top must be
                        ' above socle1's Top by more than triangle1_1's height; a drop lower than
                        ' that never snaps in this pass.
                        If ctrl.Enabled = False And triangle41_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", keeping
                            ' the index part; for triangle12_3 the key becomes "coul12_3d". The
                            ' length 12 only caps the slice, so two-digit indexes fit.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so this code relies on
                            ' couleur_triangle setting it from the key held in couleur1.
                            couleur_triangle()
                            ' Snap window of 10 pixels on each axis around the slot 30 px right of
                            ' the anchor at the same Top. Example: anchor at Left 200, Top 100; a
                            ' drop at Left 236, Top 95 gives |95-100| = 5 and |236-230| = 6, so it
                            ' snaps to Left 230, Top 100.
                            If Math.Abs(triangle41_6.Top - ctrl.Top) <= 10 And Math.Abs(triangle41_6.Left - (ctrl.Left + 30)) <= 10 Then
                                ' On the anchor's d edge any couleur from 1 to 4 is accepted; any
                                ' other value counts as a mismatch.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's d-edge number left by chiffrage in chiffred is
                                    ' kept in chiffre2d for the first exercise row, because
                                    ' chiffred is reused by later lookups.
                                    chiffre2d = chiffred
                                    triangle41_6.Top = ctrl.Top
                                    triangle41_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed; every search in this
                                    ' handler treats disabled tiles as occupied slots.
                                    triangle41_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor returns the tile to
                                    ' triangle41_1's position and stops, so no exercise opens and
                                    ' the counter is unchanged.
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor found, look for a placed tile exactly 30 px further right at the same
        ' Top. Exact equality works here because the tile now holds snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches with its g edge, hence the g
                                ' suffix in the key.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle41_6.Left + 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                    ' Only couleur 1 or 4 is accepted on a g edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g-edge number pairs with this tile's
                                        ' chiffre1d in the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap already made: the tile
                                        ' goes back to triangle41_1's position and is enabled
                                        ' again, since it was disabled when it snapped.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, a placed tile exactly 53 px above at the same Left, tested on its b edge; 53 is
        ' the same vertical step used when snapping below a tile.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then
                                    ' Only couleur 2 or 4 is accepted on a b edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper neighbour's number goes into the third
                                        ' exercise row against chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Failing the upper check also undoes the side snap made
                                        ' above; position and Enabled are both restored.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test: an even-suffix tile (_2, _4, _6) that is placed at exactly this Top and
        ' Left means the slot is taken. It runs even when nothing snapped, in which case only an
        ' exact coordinate match triggers it.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle41_6 itself, which after a snap is
                            ' disabled at exactly this spot and would otherwise always count as an
                            ' overlap.
                            If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                ' An overlap cancels the placement: Enabled is restored and the
                                ' tile returns to triangle41_1's position before the handler
                                ' leaves.
                                triangle41_6.Enabled = True
                                triangle41_6.Top = triangle41_1.Top
                                triangle41_6.Left = triangle41_1.Left
                                triangle41_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a right-of-tile snap opens an exercise in this branch; one form holds up to three
        ' rows: the anchor row always, the right-neighbour row if trd1 and the upper-neighbour row
        ' if trh1.
        If trg1 = 1 Then
            ' A new form per placement; the local name shadows the calculseul type, so the members
            ' set below belong to this instance.
            Dim calculseul = New calculseul
            calculseul.Show()
            ' operation chooses the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". For 2 and 4 the
            ' larger number goes first, e.g. chiffre2d 7 and chiffre1g 1 under operation 2 show 7
            ' - 1.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer; Rnd lies in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2 with equal chance and picks which factor is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Second row only when the right neighbour matched: chiffre3g against chiffre1d, under
            ' the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Third row only when the upper neighbour matched: chiffre4b against chiffre1h, under
            ' the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both numbers and its answer box, and that box
            ' is disabled so it cannot be filled.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent, leaving a single-row
            ' exercise without a total.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets the prefix nombrechiffre & " x";
            ' m1 and m2 always, m3 to m6 only for rows that exist.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, tried only when no right-of-tile snap happened: anchor 30 px to the left
        ' of a placed tile, tested on that tile's g edge with couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100; a drop at Left 165, Top
                                ' 108 gives |108-100| = 8 and |165-170| = 5, so the tile snaps to
                                ' Left 170, Top 100.
                                If Math.Abs(triangle41_6.Top - ctrl.Top) <= 10 And Math.Abs(triangle41_6.Left - (ctrl.Left - 30)) <= 10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g-edge number pairs with this tile's
                                        ' chiffre1d in the first row.
                                        chiffre2g = chiffreg
                                        triangle41_6.Top = ctrl.Top
                                        triangle41_6.Left = ctrl.Left - 30
                                        triangle41_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-of-tile path;
                                        ' nothing in this handler reads it back.
                                        gauche = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed tile exactly 30 px further left at the same Top; its d edge
            ' (couleur 1 to 4) faces this tile's g edge, so chiffre3d later pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper-neighbour check as in the first attempt: a tile 53 px above, b edge, couleur 2
            ' or 4, number into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test as in the first attempt, now against the left-snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = True
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for a left-of-tile snap: row 1 is the anchor's chiffre2g against chiffre1d,
            ' using the same operation mapping and ordering; e.g. operation 4 with chiffre2g 3 and
            ' chiffre1d 1 shows 3 : 1.
            If trg2 = 1 Then
                Dim calculseul = New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' Second row pairs the far-left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Third row again uses the upper neighbour's chiffre4b against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled as in the first exercise, guarded here by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, only when neither side snap happened: place the tile directly below a
        ' placed tile, 53 px lower at the same Left, tested on that tile's b edge with couleur 2
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Top 100, Left 200; a drop at Top 160, Left
                                ' 195 gives |160-100-53| = 7 and |195-200| = 5, so the tile snaps
                                ' to Top 153, Left 200.
                                If Math.Abs(triangle41_6.Top - ctrl.Top - 53) <= 10 And Math.Abs(triangle41_6.Left - ctrl.Left) <= 10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper anchor's b-edge number pairs with this tile's
                                        ' chiffre1h in the first row.
                                        chiffre2b = chiffreb
                                        triangle41_6.Top = ctrl.Top + 53
                                        triangle41_6.Left = ctrl.Left
                                        triangle41_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below an anchor, the side neighbours are checked: first a placed tile 30 px to the
            ' left, whose d edge (couleur 1 to 4) gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then a placed tile 30 px to the right, whose g edge (couleur 1 or 4) gives chiffre4g
            ' and sets trh3; on this path trh3 marks the right neighbour, not one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_6.Left + 30 = ctrl3.Left And triangle41_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap test for the below-anchor position, same rule as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = True
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for a below-anchor snap: row 1 is chiffre2b with chiffre1h, row 2 the left
            ' neighbour's chiffre3d with chiffre1g, row 3 the right neighbour's chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calculseul = New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the right neighbour matched; operations 2 and 4 still
                ' put the larger of chiffre4g and chiffre1d first.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Absent side neighbours blank and disable their rows; the total is disabled only
                ' when both are absent.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Prefixes follow the same rule: m1 and m2 always, the side rows only when their
                ' neighbour matched.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped: the tile goes back to triangle41_1's position, and unlike the
        ' mismatch paths the handler carries on to the counter check, which then changes nothing.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_6.Top = triangle41_1.Top
            triangle41_6.Left = triangle41_1.Left
        End If
        ' One count per release that placed the tile, whichever attempt succeeded; compteur shows
        ' the running total kept in the shared compteurtriangle field.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
