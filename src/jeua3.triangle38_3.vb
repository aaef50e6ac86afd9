' Handles the release of a draggable triangle piece on Panel1. It tries to snap the piece beside
' or above a piece already fixed on the board and checks that the touching sides carry compatible
' colour codes. It then opens a calculseul form with one arithmetic row per matching side. Three
' placements are tried in order: to the right of a fixed piece, to its left, then above it, and
' each later one runs only when the earlier ones found no snap. Every check walks generated
' control names, calls couleur_triangle and chiffrage, and then reads the shared fields couleur,
' chiffred, chiffreg and chiffreh. A mismatched colour or an occupied spot sends the piece back to
' triangle38_2's position and ends the handler.
Imports System.Math


Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle38_3; the code treats e.button 2 as the
    ''' right button and 1 as the left one.
    ''' </summary>
    Private Sub triangle38_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_3.MouseUpEvent
' After the right-button swap to triangle38_4, the snap logic below does not run for triangle38_3.
If e.button = 2 Then
' The right button swaps this piece for triangle38_4 at whatever position that control already
' has; BringToFront draws it above overlapping pieces.
triangle38_3.Visible = False
triangle38_4.Visible = True
triangle38_4.BringToFront()
Exit Sub
End If
' Only the left button clears the shared _mouseDown flag; the snap logic below runs for any button
' value other than 2.
If e.button = 1 Then 'if left button
_mouseDown = False
End If
' All nine placement flags restart at 0 on each release. trg1, trg2 and trg3 record a snap to the
' right of, left of or above a fixed piece. The matching trd and trh flags record extra neighbours
' found for that placement and decide which result rows get filled.
trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0
' Numbers on this piece's own sides: chiffre1g is paired with a neighbour on its left, chiffre1d
' with one on its right, and chiffre1b with one below it.
chiffre1g = 8
chiffre1d = 9
chiffre1b = 4
' Scans names triangle1_2 through triangle61_6 using only the even second indices 2, 4 and 6; each
' name is compared with every control in Panel1, so a name with no control matches nothing.
a = 1
Do
b = 2
Do
triangle = "triangle" + CStr(a) + "_" + CStr(b)
 For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
' Only disabled pieces count as fixed, and only those whose Top lies more than one triangle1_1
' height above socle1's top can be snapped to.
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
' Mid from position 9 drops the 8-letter prefix "triangle", so triangle12_4 gives couleur1 =
' "coul12_4d", the entry for the side of that piece facing a piece placed to its right.
couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
couleur_triangle()
' Snap tolerance is 10 pixels on each axis around the slot 30 pixels right of the fixed piece. For
' example, a fixed piece at Left 100, Top 200 and a drop at Left 136, Top 195 give offsets 6 and
' -5, so the piece snaps to Left 130, Top 200.
If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 And triangle38_3.Left - (ctrl.Left + 30) <= 10 And triangle38_3.Left - (ctrl.Left + 30) >= -10 Then
' This side must carry colour code 2 or 4. Code 4 passes every side test in this handler, while 1,
' 2 and 3 each pass only one kind of side.
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle, 9, 12) + "d"
chiffrage()
' The number is read from chiffred straight after chiffrage runs on the name held in chiffre.
chiffre2d = chiffred
triangle38_3.Top = ctrl.Top
triangle38_3.Left = ctrl.Left + 30
' Disabling the piece marks it as fixed, which is what every later scan, including the overlap
' check, uses to find placed pieces.
triangle38_3.Enabled = False
trg1 = 1
Else
' A colour mismatch returns the piece to triangle38_2's position and ends the handler without
' opening a result form.
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
Exit Sub
End If
End If
End If
End If
Next
b = b + 2
Loop Until b > 6
a = a + 1
Loop Until a > 61
' With the piece fixed right of another, look for a fixed piece exactly 30 pixels further right;
' exact equality works because the snap has already aligned the position.
If trg1 = 1 Then
c = 1
Do
d = 2
Do
triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
 For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
couleur_triangle()
If triangle38_3.Left + 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then
' A left side facing this piece is accepted with codes 1 or 4; its number pairs with chiffre1d.
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
chiffrage()
chiffre3g = chiffreg
trd1 = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
' Enabled goes back to True because the earlier snap had disabled the piece, so it is no longer
' treated as fixed after the rejection.
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
d = d + 2
Loop Until d > 6
c = c + 1
Loop Until c > 61
End If
If trg1 = 1 Then
f = 1
Do
g = 2
Do
triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
 For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
couleur_triangle()
' A fixed piece whose Top is exactly 53 pixels lower in the same column sits under this one; its h
' side, codes 3 or 4, is paired with chiffre1b.
If triangle38_3.Top + 53 = ctrl3.Top And triangle38_3.Left = ctrl3.Left Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
chiffrage()
chiffre4h = chiffreh
trh1 = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
g = g + 2
Loop Until g > 6
f = f + 1
Loop Until f > 61
End If
' Overlap check: scans the odd second indices 1, 3 and 5 for a fixed piece at exactly the same Top
' and Left. A hit sends the piece back even after a snap, before any result form opens.
h = 1
Do
i = 1
Do
triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
 For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
' triangle38_3 is excluded by name because, once snapped, it is itself disabled and sits at its
' own position.
If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then
triangle38_3.Enabled = True
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
Next
i = i + 2
Loop Until i > 5
h = h + 1
Loop Until h > 61
' One calculseul form is opened per successful placement. Row 1 always holds the snapped pair, and
' rows 2 and 3 only when the extra neighbour flags are set.
If trg1 = 1 Then ' calcul du resultat si 1 chiffre cote à cote (g ou d ou h)
Dim figure38_3 As calculseul = New calculseul()
figure38_3.Show()
' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :.
If operation = 1 Then
figure38_3.chiffre1.Text = chiffre2d
figure38_3.chiffre2.Text = chiffre1g
figure38_3.signe1.Text = "+"
ElseIf operation = 2 Then
' For subtraction and division the larger value goes first. For example, chiffre2d = 5 against
' chiffre1g = 8 fails 5 > 8, so the row shows 8 - 5.
If chiffre2d > chiffre1g Then
figure38_3.chiffre1.Text = chiffre2d
figure38_3.chiffre2.Text = chiffre1g
Else
figure38_3.chiffre1.Text = chiffre1g
figure38_3.chiffre2.Text = chiffre2d
End If
figure38_3.signe1.Text = "-"
ElseIf operation = 3 Then
' Randomize reseeds from the system timer, and because Rnd returns values in [0, 1), Int(2 * Rnd()
' + 1) yields 1 or 2, choosing the order of the two factors at random.
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre1.Text = chiffre2d
figure38_3.chiffre2.Text = chiffre1g
Else
figure38_3.chiffre1.Text = chiffre1g
figure38_3.chiffre2.Text = chiffre2d
End If
figure38_3.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2d > chiffre1g Then
figure38_3.chiffre1.Text = chiffre2d
figure38_3.chiffre2.Text = chiffre1g
Else
figure38_3.chiffre1.Text = chiffre1g
figure38_3.chiffre2.Text = chiffre2d
End If
figure38_3.signe1.Text = ":"
End If
If trd1 = 1 Then
If operation = 1 Then
figure38_3.chiffre3.Text = chiffre3g
figure38_3.chiffre4.Text = chiffre1d
figure38_3.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3g > chiffre1d Then
figure38_3.chiffre3.Text = chiffre3g
figure38_3.chiffre4.Text = chiffre1d
Else
figure38_3.chiffre3.Text = chiffre1d
figure38_3.chiffre4.Text = chiffre3g
End If
figure38_3.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre3.Text = chiffre3g
figure38_3.chiffre4.Text = chiffre1d
Else
figure38_3.chiffre3.Text = chiffre1d
figure38_3.chiffre4.Text = chiffre3g
End If
figure38_3.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3g > chiffre1d Then
figure38_3.chiffre3.Text = chiffre3g
figure38_3.chiffre4.Text = chiffre1d
Else
figure38_3.chiffre3.Text = chiffre1d
figure38_3.chiffre4.Text = chiffre3g
End If
figure38_3.signe2.Text = ":"
End If
End If
If trh1 = 1 Then
If operation = 1 Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
figure38_3.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = ":"
End If
End If
' Rows with no neighbour show "/" and their result box is disabled; the total box is disabled only
' when both extra rows are empty.
If trd1 = 0 Then
figure38_3.chiffre3.Text = "/"
figure38_3.chiffre4.Text = "/"
figure38_3.resultat2.Text = "/"
figure38_3.resultat2.Enabled = False
End If
If trh1 = 0 Then
figure38_3.chiffre5.Text = "/"
figure38_3.chiffre6.Text = "/"
figure38_3.resultat3.Text = "/"
figure38_3.resultat3.Enabled = False
End If
If trd1 = 0 And trh1 = 0 Then
figure38_3.total.Text = "/"
figure38_3.total.Enabled = False
End If
' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by " x", so with
' nombrechiffre = 3 the label reads "3 x".
If chiffremultiple = 1 Then
figure38_3.m1.Text = nombrechiffre & " x"
figure38_3.m2.Text = nombrechiffre & " x"
If trd1 = 1 Then
figure38_3.m3.Text = nombrechiffre & " x"
figure38_3.m4.Text = nombrechiffre & " x"
End If
If trh1 = 1 Then
figure38_3.m5.Text = nombrechiffre & " x"
figure38_3.m6.Text = nombrechiffre & " x"
End If
End If
End If
' Second attempt, tried only if the right-side snap failed: snap 30 pixels to the left of a fixed
' piece, pairing its g side (codes 1 or 4) with chiffre1d.
If trg1 = 0 Then
a = 1
Do
b = 2
Do
triangle = "triangle" + CStr(a) + "_" + CStr(b)
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
couleur_triangle()
If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 And triangle38_3.Left - (ctrl.Left - 30) <= 10 And triangle38_3.Left - (ctrl.Left - 30) >= -10 Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle, 9, 12) + "g"
chiffrage()
chiffre2g = chiffreg
triangle38_3.Top = ctrl.Top
triangle38_3.Left = ctrl.Left - 30
triangle38_3.Enabled = False
trg2 = 1
' gauche is a shared field set to 1 only on this left-side snap; this handler never reads it.
gauche = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
Exit Sub
End If
End If
End If
End If
Next
b = b + 2
Loop Until b > 6
a = a + 1
Loop Until a > 61
' In this placement the extra horizontal neighbour sits exactly 30 pixels to the left, and its d
' side faces this piece's chiffre1g.
If trg2 = 1 Then
c = 1
Do
d = 2
Do
triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
couleur_triangle()
If triangle38_3.Left - 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
chiffrage()
chiffre3d = chiffred
trd2 = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
d = d + 2
Loop Until d > 6
c = c + 1
Loop Until c > 61
End If
If trg2 = 1 Then
f = 1
Do
g = 2
Do
triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
couleur_triangle()
If triangle38_3.Top + 53 = ctrl3.Top And triangle38_3.Left = ctrl3.Left Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
chiffrage()
chiffre4h = chiffreh
trh2 = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
g = g + 2
Loop Until g > 6
f = f + 1
Loop Until f > 61
End If
' Overlap check for the left-side placement; it runs even when trg2 is 0.
h = 1
Do
i = 1
Do
triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then
triangle38_3.Enabled = True
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
Next
i = i + 2
Loop Until i > 5
h = h + 1
Loop Until h > 61
' Row 1 here pairs chiffre2g with chiffre1d, the mirror of the right-side case.
If trg2 = 1 Then ' calcul du resultat si 1 chiffre
Dim figure38_3 As calculseul = New calculseul()
figure38_3.Show()
If operation = 1 Then
figure38_3.chiffre1.Text = chiffre2g
figure38_3.chiffre2.Text = chiffre1d
figure38_3.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2g > chiffre1d Then
figure38_3.chiffre1.Text = chiffre2g
figure38_3.chiffre2.Text = chiffre1d
Else
figure38_3.chiffre1.Text = chiffre1d
figure38_3.chiffre2.Text = chiffre2g
End If
figure38_3.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre1.Text = chiffre2g
figure38_3.chiffre2.Text = chiffre1d
Else
figure38_3.chiffre1.Text = chiffre1d
figure38_3.chiffre2.Text = chiffre2g
End If
figure38_3.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2g > chiffre1d Then
figure38_3.chiffre1.Text = chiffre2g
figure38_3.chiffre2.Text = chiffre1d
Else
figure38_3.chiffre1.Text = chiffre1d
figure38_3.chiffre2.Text = chiffre2g
End If
figure38_3.signe1.Text = ":"
End If
If trd2 = 1 Then
If operation = 1 Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
figure38_3.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
Else
figure38_3.chiffre3.Text = chiffre1g
figure38_3.chiffre4.Text = chiffre3d
End If
figure38_3.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
Else
figure38_3.chiffre3.Text = chiffre1g
figure38_3.chiffre4.Text = chiffre3d
End If
figure38_3.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
Else
figure38_3.chiffre3.Text = chiffre1g
figure38_3.chiffre4.Text = chiffre3d
End If
figure38_3.signe2.Text = ":"
End If
End If
If trh2 = 1 Then
If operation = 1 Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
figure38_3.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = ":"
End If
End If
If trd2 = 0 Then
figure38_3.chiffre3.Text = "/"
figure38_3.chiffre4.Text = "/"
figure38_3.resultat2.Text = "/"
figure38_3.resultat2.Enabled = False
End If
If trh2 = 0 Then
figure38_3.chiffre5.Text = "/"
figure38_3.chiffre6.Text = "/"
figure38_3.resultat3.Text = "/"
figure38_3.resultat3.Enabled = False
End If
If trd2 = 0 And trh2 = 0 Then
figure38_3.total.Text = "/"
figure38_3.total.Enabled = False
End If
If chiffremultiple = 1 Then
figure38_3.m1.Text = nombrechiffre & " x"
figure38_3.m2.Text = nombrechiffre & " x"
If trd2 = 1 Then
figure38_3.m3.Text = nombrechiffre & " x"
figure38_3.m4.Text = nombrechiffre & " x"
End If
If trh2 = 1 Then
figure38_3.m5.Text = nombrechiffre & " x"
figure38_3.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
' Third attempt, only after both side snaps failed: place the piece 53 pixels above a fixed piece,
' pairing that piece's h side (codes 3 or 4) with chiffre1b.
If trg1 = 0 And trg2 = 0 Then
a = 1
Do
b = 2
Do
triangle = "triangle" + CStr(a) + "_" + CStr(b)
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
couleur_triangle()
' The tolerance is again 10 pixels. For example, a fixed piece at Top 300 and a drop at Top 250
' give 250 - 300 + 53 = 3, so the piece snaps to Top 247 in the same column.
If triangle38_3.Top - ctrl.Top + 53 <= 10 And triangle38_3.Top - ctrl.Top + 53 >= -10 And triangle38_3.Left - ctrl.Left <= 10 And triangle38_3.Left - ctrl.Left >= -10 Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle, 9, 12) + "h"
chiffrage()
chiffre2h = chiffreh
triangle38_3.Top = ctrl.Top - 53
triangle38_3.Left = ctrl.Left
triangle38_3.Enabled = False
trg3 = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
Exit Sub
End If
End If
End If
End If
Next
b = b + 2
Loop Until b > 6
a = a + 1
Loop Until a > 61
' After the vertical snap, neighbours are sought on both sides at the same Top: first the left one
' by its d side, then the right one by its g side, and both set trd3.
If trg3 = 1 Then
c = 1
Do
d = 2
Do
triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
couleur_triangle()
If triangle38_3.Left - 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
chiffrage()
chiffre3d = chiffred
trd3 = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
d = d + 2
Loop Until d > 6
c = c + 1
Loop Until c > 61
End If
If trg3 = 1 Then
f = 1
Do
g = 2
Do
triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
couleur_triangle()
If triangle38_3.Left + 30 = ctrl3.Left And triangle38_3.Top = ctrl3.Top Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
chiffrage()
chiffre3g = chiffreg
trd3 = 1
Else
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
g = g + 2
Loop Until g > 6
f = f + 1
Loop Until f > 61
End If
h = 1
Do
i = 1
Do
triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then
triangle38_3.Enabled = True
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
triangle38_3.Enabled = True
Exit Sub
End If
End If
End If
Next
i = i + 2
Loop Until i > 5
h = h + 1
Loop Until h > 61
' Row 1 pairs chiffre2h with chiffre1b, and row 2 uses chiffre3d with chiffre1g when trd3 is set.
If trg3 = 1 Then ' calcul du resultat si 1 chiffre cote à cote (h ou d ou g)
Dim figure38_3 As calculseul = New calculseul()
figure38_3.Show()
If operation = 1 Then
figure38_3.chiffre1.Text = chiffre2h
figure38_3.chiffre2.Text = chiffre1b
figure38_3.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2h > chiffre1b Then
figure38_3.chiffre1.Text = chiffre2h
figure38_3.chiffre2.Text = chiffre1b
Else
figure38_3.chiffre1.Text = chiffre1b
figure38_3.chiffre2.Text = chiffre2h
End If
figure38_3.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre1.Text = chiffre2h
figure38_3.chiffre2.Text = chiffre1b
Else
figure38_3.chiffre1.Text = chiffre1b
figure38_3.chiffre2.Text = chiffre2h
End If
figure38_3.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2h > chiffre1b Then
figure38_3.chiffre1.Text = chiffre2h
figure38_3.chiffre2.Text = chiffre1b
Else
figure38_3.chiffre1.Text = chiffre1b
figure38_3.chiffre2.Text = chiffre2h
End If
figure38_3.signe1.Text = ":"
End If
If trd3 = 1 Then
If operation = 1 Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
figure38_3.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
Else
figure38_3.chiffre3.Text = chiffre1g
figure38_3.chiffre4.Text = chiffre3d
End If
figure38_3.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
Else
figure38_3.chiffre3.Text = chiffre1g
figure38_3.chiffre4.Text = chiffre3d
End If
figure38_3.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
figure38_3.chiffre3.Text = chiffre3d
figure38_3.chiffre4.Text = chiffre1g
Else
figure38_3.chiffre3.Text = chiffre1g
figure38_3.chiffre4.Text = chiffre3d
End If
figure38_3.signe2.Text = ":"
End If
End If
If trh3 = 1 Then
If operation = 1 Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
figure38_3.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
figure38_3.chiffre5.Text = chiffre4h
figure38_3.chiffre6.Text = chiffre1b
Else
figure38_3.chiffre5.Text = chiffre1b
figure38_3.chiffre6.Text = chiffre4h
End If
figure38_3.signe3.Text = ":"
End If
End If
If trd3 = 0 Then
figure38_3.chiffre3.Text = "/"
figure38_3.chiffre4.Text = "/"
figure38_3.resultat2.Text = "/"
figure38_3.resultat2.Enabled = False
End If
If trh3 = 0 Then
figure38_3.chiffre5.Text = "/"
figure38_3.chiffre6.Text = "/"
figure38_3.resultat3.Text = "/"
figure38_3.resultat3.Enabled = False
End If
If trd3 = 0 And trh3 = 0 Then
figure38_3.total.Text = "/"
figure38_3.total.Enabled = False
End If
If chiffremultiple = 1 Then
figure38_3.m1.Text = nombrechiffre & " x"
figure38_3.m2.Text = nombrechiffre & " x"
If trd3 = 1 Then
figure38_3.m3.Text = nombrechiffre & " x"
figure38_3.m4.Text = nombrechiffre & " x"
End If
If trh3 = 1 Then
figure38_3.m5.Text = nombrechiffre & " x"
figure38_3.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
' Any snap that survived the overlap checks increments compteurtriangle and shows it in compteur;
' rejected drops leave the handler earlier and are not counted.
If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
compteurtriangle += 1
compteur.Text = compteurtriangle
End If
' A release near no fixed piece returns triangle38_3 to triangle38_2's position.
If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
triangle38_3.Top = triangle38_2.Top
triangle38_3.Left = triangle38_2.Left
End If
End Sub
End Class
