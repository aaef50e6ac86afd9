' Handles the release of the triangle52_3 piece in Panel1. It tries to snap the piece to a placed,
' disabled piece in three positions: 30 px to the right of it, 30 px to the left of it, then 53 px
' above it. It stops at the first position that succeeds. After a snap it looks for more placed
' pieces touching the piece's other edges and reads their numbers. It then opens a calculseul
' window with one arithmetic row for each edge that touches. A colour mismatch or an overlap sends
' the piece back to triangle52_2's position and ends the handler. Keys pass through shared fields:
' couleur1 to couleur_triangle (result in couleur), and chiffre to chiffrage (results in chiffred,
' chiffreg, chiffreh).
Imports System.Math
Imports System.Media
Imports System.Drawing.Imaging
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The snapping logic runs for any button except 2. That includes a middle release, which
    ''' leaves _mouseDown unchanged because only button 1 clears it.
    ''' </summary>
    Private Sub triangle52_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_3.MouseUpEvent
        ' The right button hides this piece and shows triangle52_4 in front of it. The placement
        ' logic below does not run after a right release.
        If e.button = 2 Then
            triangle52_3.Visible = False
            triangle52_4.Visible = True
            ' BringToFront draws triangle52_4 over any sibling in the panel that overlaps the same
            ' area.
            triangle52_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        '____________________________________________________
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers. chiffre1g is paired with the number of the
        ' anchor it lands to the right of, chiffre1d with a piece on its other side, and chiffre1b
        ' with a piece 53 px below.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1b = 4
        '________________________________________
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece, because snapping
                        ' disables the piece in this handler. An anchor is used only if its Top is
                        ' more than triangle1_1.Height above socle1.Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8 letters of "triangle" and keeps the
                            ' index part. For example, "triangle7_4" gives "7_4" and the key
                            ' "coul7_4d". A length of 12 easily covers the longest part, "61_6".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 must be set before this call, and couleur is tested right
                            ' after it. The key reaches couleur_triangle only through these shared
                            ' fields, so this order has to stay.
                            couleur_triangle()
                            ' The release point only has to fall within ±10 px of the spot 30 px
                            ' to the right of the anchor. Example: anchor at Top 200, Left 100,
                            ' released at Top 205, Left 138. The Top difference is 5 and 138 − 130
                            ' = 8, both in range, so the piece snaps to Top 200, Left 130.
                            If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And triangle52_3.Left - (ctrl.Left + 30) <= 10 And triangle52_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Toward this side only colour codes 1 and 4 are accepted. Any
                                ' other code rejects the placement outright instead of trying the
                                ' other positions.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same key through chiffre, and its
                                    ' result is read from chiffred right after the call. Calling
                                    ' it before setting chiffre would read the previous key's
                                    ' number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets lets the neighbour scans below
                                    ' match positions with plain equality instead of a tolerance.
                                    triangle52_3.Top = ctrl.Top
                                    triangle52_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Other pieces can then
                                    ' anchor on it, and the overlap scans treat it as settled.
                                    triangle52_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour puts the piece back on triangle52_2 and
                                    ' leaves the handler, so no window opens and the counter does
                                    ' not change. The loops do not stop at the first match; a
                                    ' later matching anchor overwrites chiffre2d and the position.
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '__________________________________________________

        If trg1 = 1 Then
            ' The neighbour scans run only after a snap. Because the piece now sits at exact
            ' coordinates, they test exact offsets with no ±10 window.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The piece on the other side must sit exactly 30 px further right
                                ' on the same row. Its facing edge uses the "g" key.
                                If triangle52_3.Left + 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 are all accepted here. The rejection branch
                                    ' re-enables the piece because the snap above had already
                                    ' disabled it.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        triangle52_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' The lower neighbour must be exactly 53 px below with the same
                                ' Left. Only codes 3 and 4 are accepted for the "h" edge.
                                If triangle52_3.Top + 53 = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h holds the lower neighbour's number. The third
                                        ' row of the window reads it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        triangle52_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '____________________________________________________
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Only an exact Top and Left match counts, which fits the snapped
                            ' offsets the placed pieces use.
                            If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                triangle52_3.Enabled = True
                                triangle52_3.Top = triangle52_2.Top
                                triangle52_3.Left = triangle52_2.Left
                                triangle52_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '________________________________________
        If trg1 = 1 Then
            ' A new calculseul window opens on every successful release. Show does not wait for
            ' the window to close, so the handler goes on filling its fields after it is visible.
            Dim ca As New calculseul
            ca.Show()

            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves the first row's operands and sign unset.
            If operation = 1 Then
                ca.chiffre1.Text = chiffre2d
                ca.chiffre2.Text = chiffre1g
                ca.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater with > goes first. For
                ' example, chiffre2d = 3 and chiffre1g = 6 give "6 - 3".
                If chiffre2d > chiffre1g Then
                    ca.chiffre1.Text = chiffre2d
                    ca.chiffre2.Text = chiffre1g
                Else
                    ca.chiffre1.Text = chiffre1g
                    ca.chiffre2.Text = chiffre2d
                End If
                ca.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. For
                ' example, 0.73 gives 2.46, which becomes 2. This value picks which number is
                ' shown first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    ca.chiffre1.Text = chiffre2d
                    ca.chiffre2.Text = chiffre1g
                Else
                    ca.chiffre1.Text = chiffre1g
                    ca.chiffre2.Text = chiffre2d
                End If
                ca.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction but shows the ":"
                ' sign.
                If chiffre2d > chiffre1g Then
                    ca.chiffre1.Text = chiffre2d
                    ca.chiffre2.Text = chiffre1g
                Else
                    ca.chiffre1.Text = chiffre1g
                    ca.chiffre2.Text = chiffre2d
                End If
                ca.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's number (chiffre3g) with this piece's
            ' chiffre1d. It is filled only when that neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    ca.chiffre3.Text = chiffre3g
                    ca.chiffre4.Text = chiffre1d
                    ca.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        ca.chiffre3.Text = chiffre3g
                        ca.chiffre4.Text = chiffre1d
                    Else
                        ca.chiffre3.Text = chiffre1d
                        ca.chiffre4.Text = chiffre3g
                    End If
                    ca.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ca.chiffre3.Text = chiffre3g
                        ca.chiffre4.Text = chiffre1d
                    Else
                        ca.chiffre3.Text = chiffre1d
                        ca.chiffre4.Text = chiffre3g
                    End If
                    ca.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ca.chiffre3.Text = chiffre3g
                        ca.chiffre4.Text = chiffre1d
                    Else
                        ca.chiffre3.Text = chiffre1d
                        ca.chiffre4.Text = chiffre3g
                    End If
                    ca.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's number (chiffre4h) with this piece's
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    ca.chiffre5.Text = chiffre4h
                    ca.chiffre6.Text = chiffre1b
                    ca.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        ca.chiffre5.Text = chiffre4h
                        ca.chiffre6.Text = chiffre1b
                    Else
                        ca.chiffre5.Text = chiffre1b
                        ca.chiffre6.Text = chiffre4h
                    End If
                    ca.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ca.chiffre5.Text = chiffre4h
                        ca.chiffre6.Text = chiffre1b
                    Else
                        ca.chiffre5.Text = chiffre1b
                        ca.chiffre6.Text = chiffre4h
                    End If
                    ca.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        ca.chiffre5.Text = chiffre4h
                        ca.chiffre6.Text = chiffre1b
                    Else
                        ca.chiffre5.Text = chiffre1b
                        ca.chiffre6.Text = chiffre4h
                    End If
                    ca.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and its result. The result is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                ca.chiffre3.Text = "/"
                ca.chiffre4.Text = "/"
                ca.resultat2.Text = "/"
                ca.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                ca.chiffre5.Text = "/"
                ca.chiffre6.Text = "/"
                ca.resultat3.Text = "/"
                ca.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing, leaving just the first
            ' row.
            If trd1 = 0 And trh1 = 0 Then
                ca.total.Text = "/"
                ca.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets the prefix nombrechiffre followed
            ' by " x". Rows that are filled with "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                ca.m1.Text = nombrechiffre & " x"
                ca.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ca.m3.Text = nombrechiffre & " x"
                    ca.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    ca.m5.Text = nombrechiffre & " x"
                    ca.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' si on clique sur le triangle de gauche
        If trg1 = 0 Then
            ' The second attempt runs only when the first did not snap. It mirrors the first with
            ' the anchor on the other side: the target is 30 px to the left of the anchor, and the
            ' anchor's "g" edge is checked.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same filter applies as in the first attempt: the anchor must be
                            ' disabled and above the socle1 limit.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: anchor at Top 200, Left 100, released at Top 194, Left
                                ' 75. The offsets are −6 and 75 − 70 = 5, both in range, so the
                                ' piece snaps to Top 200, Left 70.
                                If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And triangle52_3.Left - (ctrl.Left - 30) <= 10 And triangle52_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any code from 1 to 4 is accepted on the anchor's "g" edge,
                                    ' the same set the first attempt allows for a "g" neighbour.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_3.Top = ctrl.Top
                                        triangle52_3.Left = ctrl.Left - 30
                                        triangle52_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '__________________________________________________

            If trg2 = 1 Then
                ' The side neighbour for this attempt must lie exactly 30 px further left, with
                ' only codes 1 or 4 on its "d" edge. Its number goes into chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle52_3.Left - 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour scan is the same as in the first attempt and writes the same
            ' chiffre4h field, but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle52_3.Top + 53 = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '____________________________________________________
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                    triangle52_3.Enabled = True
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    triangle52_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '________________________________________
            If trg2 = 1 Then
                ' In this window the first row pairs the anchor's chiffre2g with chiffre1d. The
                ' second row pairs chiffre3d with chiffre1g, the reverse of the first attempt's
                ' pairing.
                Dim ca As New calculseul
                ca.Show()
                If operation = 1 Then
                    ca.chiffre1.Text = chiffre2g
                    ca.chiffre2.Text = chiffre1d
                    ca.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 5 and chiffre1d = 2 give "5 - 2". If
                    ' the two compare equal, the else branch puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        ca.chiffre1.Text = chiffre2g
                        ca.chiffre2.Text = chiffre1d
                    Else
                        ca.chiffre1.Text = chiffre1d
                        ca.chiffre2.Text = chiffre2g
                    End If
                    ca.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ca.chiffre1.Text = chiffre2g
                        ca.chiffre2.Text = chiffre1d
                    Else
                        ca.chiffre1.Text = chiffre1d
                        ca.chiffre2.Text = chiffre2g
                    End If
                    ca.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ca.chiffre1.Text = chiffre2g
                        ca.chiffre2.Text = chiffre1d
                    Else
                        ca.chiffre1.Text = chiffre1d
                        ca.chiffre2.Text = chiffre2g
                    End If
                    ca.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ca.chiffre3.Text = chiffre3d
                        ca.chiffre4.Text = chiffre1g
                        ca.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        ca.chiffre5.Text = chiffre4h
                        ca.chiffre6.Text = chiffre1b
                        ca.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ca.chiffre5.Text = chiffre4h
                            ca.chiffre6.Text = chiffre1b
                        Else
                            ca.chiffre5.Text = chiffre1b
                            ca.chiffre6.Text = chiffre4h
                        End If
                        ca.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ca.chiffre5.Text = chiffre4h
                            ca.chiffre6.Text = chiffre1b
                        Else
                            ca.chiffre5.Text = chiffre1b
                            ca.chiffre6.Text = chiffre4h
                        End If
                        ca.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ca.chiffre5.Text = chiffre4h
                            ca.chiffre6.Text = chiffre1b
                        Else
                            ca.chiffre5.Text = chiffre1b
                            ca.chiffre6.Text = chiffre4h
                        End If
                        ca.signe3.Text = ":"
                    End If
                End If
                ' The fillers work as in the first window, driven by trd2 and trh2.
                If trd2 = 0 Then
                    ca.chiffre3.Text = "/"
                    ca.chiffre4.Text = "/"
                    ca.resultat2.Text = "/"
                    ca.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ca.chiffre5.Text = "/"
                    ca.chiffre6.Text = "/"
                    ca.resultat3.Text = "/"
                    ca.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    ca.total.Text = "/"
                    ca.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ca.m1.Text = nombrechiffre & " x"
                    ca.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ca.m3.Text = nombrechiffre & " x"
                        ca.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ca.m5.Text = nombrechiffre & " x"
                        ca.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third attempt is tried only after both side attempts found no anchor. It seats the
        ' piece on top of an anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Every anchor scan uses the same socle1 height filter.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test is Top − anchor.Top + 53 within ±10, so the piece must
                                ' be near 53 px above the anchor. Example: anchor at Top 200, Left
                                ' 100, piece at Top 150, Left 95. Then 150 − 200 + 53 = 3 and the
                                ' Left offset is −5, so the piece snaps to Top 147, Left 100.
                                If triangle52_3.Top - (ctrl.Top) + 53 <= 10 And triangle52_3.Top - (ctrl.Top) + 53 >= -10 And triangle52_3.Left - ctrl.Left <= 10 And triangle52_3.Left - ctrl.Left >= -10 Then
                                    ' Only codes 3 and 4 are accepted on the anchor's "h" edge,
                                    ' the same rule the lower-neighbour scans use.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap places the piece exactly 53 px above the anchor
                                        ' with the same Left. This is the reverse of the +53
                                        ' offset used to find lower neighbours.
                                        triangle52_3.Top = ctrl.Top - 53
                                        triangle52_3.Left = ctrl.Left
                                        triangle52_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '__________________________________________________

            If trg3 = 1 Then
                ' In this attempt both side scans (30 px left for "d", 30 px right for "g") set
                ' trd3. So trd3 is 1 if either neighbour was found.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Only codes 1 or 4 are accepted on the left neighbour's "d"
                                    ' edge. Its number is stored in chiffre3d.
                                    If triangle52_3.Left - 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' The right-hand neighbour must sit exactly 30 px further
                                    ' right on the same row. Any code from 1 to 4 is accepted.
                                    If triangle52_3.Left + 30 = ctrl3.Left And triangle52_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '____________________________________________________
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                    triangle52_3.Enabled = True
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    triangle52_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '________________________________________
            If trg3 = 1 Then
                Dim ca As New calculseul
                ca.Show()

                ' The first row pairs the anchor's "h" number (chiffre2h) with this piece's
                ' chiffre1b.
                If operation = 1 Then
                    ca.chiffre1.Text = chiffre2h
                    ca.chiffre2.Text = chiffre1b
                    ca.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        ca.chiffre1.Text = chiffre2h
                        ca.chiffre2.Text = chiffre1b
                    Else
                        ca.chiffre1.Text = chiffre1b
                        ca.chiffre2.Text = chiffre2h

                    End If
                    ca.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ca.chiffre1.Text = chiffre2h
                        ca.chiffre2.Text = chiffre1b
                    Else
                        ca.chiffre1.Text = chiffre1b
                        ca.chiffre2.Text = chiffre2h
                    End If
                    ca.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        ca.chiffre1.Text = chiffre2h
                        ca.chiffre2.Text = chiffre1b
                    Else
                        ca.chiffre1.Text = chiffre1b
                        ca.chiffre2.Text = chiffre2h
                    End If
                    ca.signe1.Text = ":"
                End If
                '________________________________________________________________________________________
                If trd3 = 1 Then
                    If operation = 1 Then
                        ca.chiffre3.Text = chiffre3d
                        ca.chiffre4.Text = chiffre1g
                        ca.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only when trh3 is 1. This attempt's scans never set it,
                ' so it keeps the 0 from the reset at the top.
                If trh3 = 1 Then
                    If operation = 1 Then
                        ca.chiffre5.Text = chiffre4h
                        ca.chiffre6.Text = chiffre1b
                        ca.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ca.chiffre5.Text = chiffre4h
                            ca.chiffre6.Text = chiffre1b
                        Else
                            ca.chiffre5.Text = chiffre1b
                            ca.chiffre6.Text = chiffre4h
                        End If
                        ca.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ca.chiffre5.Text = chiffre4h
                            ca.chiffre6.Text = chiffre1b
                        Else
                            ca.chiffre5.Text = chiffre1b
                            ca.chiffre6.Text = chiffre4h
                        End If
                        ca.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ca.chiffre5.Text = chiffre4h
                            ca.chiffre6.Text = chiffre1b
                        Else
                            ca.chiffre5.Text = chiffre1b
                            ca.chiffre6.Text = chiffre4h
                        End If
                        ca.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    ca.chiffre3.Text = "/"
                    ca.chiffre4.Text = "/"
                    ca.resultat2.Text = "/"
                    ca.resultat2.Enabled = False
                End If
                ' With no lower-row flag, the third row gets the "/" filler and its result is
                ' disabled.
                If trh3 = 0 Then
                    ca.chiffre5.Text = "/"
                    ca.chiffre6.Text = "/"
                    ca.resultat3.Text = "/"
                    ca.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    ca.total.Text = "/"
                    ca.total.Enabled = False
                End If
                ' The operand labels work as in the other windows, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    ca.m1.Text = nombrechiffre & " x"
                    ca.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        ca.m3.Text = nombrechiffre & " x"
                        ca.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ca.m5.Text = nombrechiffre & " x"
                        ca.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Exactly one of the trg flags can be 1, so the counter goes up by one for each successful
        ' placement. Paths that left through Exit Sub never reach here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt snapped, the piece returns to triangle52_2's position. It stays enabled
        ' because no snap disabled it, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_3.Top = triangle52_2.Top
            triangle52_3.Left = triangle52_2.Left
        End If

    End Sub

End Class
