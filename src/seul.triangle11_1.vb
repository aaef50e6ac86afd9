' Handles the mouse release on the draggable piece triangle11_1: it tries to snap the piece next
' to an already placed piece in Panel1, checks that the touching sides agree by colour, and on
' success opens a calculseul form with one arithmetic exercise per touching side. Three placements
' are tried in order: to the right of a piece, to its left, then above it, each only when the
' earlier ones did not snap. Within each placement the steps run in order: the snap target, then
' extra neighbours, then an overlap check before any form is shown. State is shared through
' form-level fields: the tr* flags, the chiffre* operands, and couleur1 and chiffre, which are set
' just before couleur_triangle and chiffrage are called; couleur, chiffred, chiffreg and chiffreh
' are read right after. Any colour mismatch or overlap sends the piece back to triangle11_2's
' position and leaves the handler.
Option Strict Off
Option Explicit On
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs on every mouse release over triangle11_1; the right button swaps it for triangle11_2
	''' instead of placing it, and any other button goes through the placement search.
	''' </summary>
	Private Sub triangle11_1_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_1.MouseUpEvent
' One calculseul form per placement case; at most one of them is created per call, because each
' case runs only when the previous ones found no snap.
Dim newcalcul As calculseul
Dim newcalcul2 As calculseul
Dim newcalcul3 As calculseul

'Gestion du bouton droit
If eventArgs.button = 2 Then
' A right click hides this piece and shows triangle11_2 on top, then skips all placement logic.
triangle11_1.Visible = False
triangle11_2.Visible = True
triangle11_2.BringToFront()
Exit Sub
End If
' _mouseDown is cleared only for the left button, which ends the drag.
If eventArgs.button = 1 Then
_mouseDown = False
End If
' Every flag is reset so results of a previous drop cannot leak into this one: trg1 to trg3 mark
' which placement snapped, and the trd and trh flags mark the extra neighbours found for it.
trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0
' Fixed numbers on this piece's sides; each exercise pairs one of them with the number on the
' touching side of a neighbour, e.g. placed to the right of a piece, the 1 in chiffre1g meets that
' piece's right-side value.
chiffre1g = 1
chiffre1d = 8
chiffre1b = 5

'recherche d'un triangle accolé à droit S2
For a = 1 To 61
' Only names with an even second index (2, 4, 6) are searched as neighbours, while the overlap
' check further down uses the odd ones; 61 × 3 names are built and each is compared with every
' control in Panel1.
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
' A candidate must be disabled, which is how a placed piece is marked here, and its top must lie
' more than one triangle height above socle1.
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

' Mid from position 9 strips the eight letters of "triangle", so "triangle23_4" gives "coul23_4d";
' couleur_triangle is called right after and couleur is then tested.
couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
couleur_triangle()

' Snap window of ±10 pixels around the spot 30 pixels right of the candidate at the same height:
' with ctrl.Left = 100 and a drop at Left 137 the gap is 7, so the piece snaps to 130.
If triangle11_1.Top - ctrl.Top <= 10 And triangle11_1.Top - ctrl.Top >= -10 And triangle11_1.Left - (ctrl.Left + 30) <= 10 And triangle11_1.Left - (ctrl.Left + 30) >= -10 Then
' Only couleur 1 or 4 on the candidate's right side accepts this piece; chiffrage then yields that
' side's number in chiffred.
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "d"
chiffrage()
chiffre2d = chiffred
triangle11_1.Top = ctrl.Top
triangle11_1.Left = ctrl.Left + 30
' Disabling the piece marks it as placed, the same mark the searches use to find neighbours.
triangle11_1.Enabled = False
trg1 = 1
Else
' A colour mismatch puts the piece back at triangle11_2's position and abandons the drop, with
' nothing counted and no form shown.
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
Exit Sub
End If

End If

End If
End If
Next
Next
Next

'recherche d'un triangle accolé à gauche S3
If trg1 = 1 Then

' With the piece snapped, a placed piece exactly 30 pixels to its right (no tolerance now) adds a
' second exercise, its left-side number against chiffre1d.
For c = 1 To 61
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then

couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
couleur_triangle()

If triangle11_1.Left + 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
chiffrage()
chiffre3g = chiffreg
trd1 = 1
Else
' A mismatch on this extra side undoes the snap too and re-enables the piece so it can be dragged
' again.
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True
Exit Sub
End If

End If

End If
End If
Next
Next
Next

End If
'recherche d'un triangle sous le premier S5
If trg1 = 1 Then
' A placed piece exactly 53 pixels lower at the same Left adds the third exercise, its h side
' against chiffre1b.
For f = 1 To 61
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then

couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
couleur_triangle()
If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
chiffrage()
chiffre4h = chiffreh
trh1 = 1
Else
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If
'calcul du premier triangle S4
For h = 1 To 61
' Overlap check over the odd-indexed names: if a placed piece already sits at exactly the same Top
' and Left, the drop is undone; the name test keeps the piece from matching itself. This check
' runs whether or not a snap happened.
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then


If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
triangle11_1.Enabled = True
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True

Exit Sub

End If
End If
End If
Next
Next
Next

' Exercise form for the right-of-a-piece placement; valide is set to "1" and Timer2 is started
' alongside it.
If trg1 = 1 Then
newcalcul = New calculseul
newcalcul.Show()
Timer2.Enabled = True


valide.Text = "1"
' operation selects the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides.
If operation = 1 Then
newcalcul.chiffre1.Text = chiffre2d
newcalcul.chiffre2.Text = chiffre1g
newcalcul.signe1.Text = "+"
ElseIf operation = 2 Then
' Subtraction and division put the larger number first, e.g. chiffre2d = 3 against chiffre1g = 1
' gives "3 - 1"; on a tie the else branch puts chiffre1g first.
If chiffre2d > chiffre1g Then
newcalcul.chiffre1.Text = chiffre2d
newcalcul.chiffre2.Text = chiffre1g
Else
newcalcul.chiffre1.Text = chiffre1g
newcalcul.chiffre2.Text = chiffre2d
End If
newcalcul.signe1.Text = "-"
ElseIf operation = 3 Then
' Multiplication order is random: Rnd is in [0,1), so Int(2 * Rnd + 1) is 1 or 2, and each value
' picks one order.
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul.chiffre1.Text = chiffre2d
newcalcul.chiffre2.Text = chiffre1g
Else
newcalcul.chiffre1.Text = chiffre1g
newcalcul.chiffre2.Text = chiffre2d
End If


newcalcul.signe1.Text = "x"

ElseIf operation = 4 Then
If chiffre2d > chiffre1g Then
newcalcul.chiffre1.Text = chiffre2d
newcalcul.chiffre2.Text = chiffre1g
Else
newcalcul.chiffre1.Text = chiffre1g
newcalcul.chiffre2.Text = chiffre2d
End If
newcalcul.signe1.Text = ":"

End If


If trd1 = 1 Then
If operation = 1 Then
newcalcul.chiffre3.Text = chiffre3g
newcalcul.chiffre4.Text = chiffre1d
newcalcul.signe2.Text = "+"
ElseIf operation = 2 Then
' Same larger-first rule with chiffre1d = 8: a neighbour value of 6 fails the test and yields "8 -
' 6".
If chiffre3g > chiffre1d Then
newcalcul.chiffre3.Text = chiffre3g
newcalcul.chiffre4.Text = chiffre1d
Else
newcalcul.chiffre3.Text = chiffre1d
newcalcul.chiffre4.Text = chiffre3g
End If
newcalcul.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul.chiffre3.Text = chiffre3g
newcalcul.chiffre4.Text = chiffre1d
Else
newcalcul.chiffre3.Text = chiffre1d
newcalcul.chiffre4.Text = chiffre3g
End If


newcalcul.signe2.Text = "x"

ElseIf operation = 4 Then
If chiffre3g > chiffre1d Then
newcalcul.chiffre3.Text = chiffre3g
newcalcul.chiffre4.Text = chiffre1d
Else
newcalcul.chiffre3.Text = chiffre1d
newcalcul.chiffre4.Text = chiffre3g
End If
newcalcul.signe2.Text = ":"


End If
End If
If trh1 = 1 Then
If operation = 1 Then
newcalcul.chiffre5.Text = chiffre4h
newcalcul.chiffre6.Text = chiffre1b
newcalcul.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
newcalcul.chiffre5.Text = chiffre4h
newcalcul.chiffre6.Text = chiffre1b
Else
newcalcul.chiffre5.Text = chiffre1b
newcalcul.chiffre6.Text = chiffre4h
End If
newcalcul.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul.chiffre5.Text = chiffre4h
newcalcul.chiffre6.Text = chiffre1b
Else
newcalcul.chiffre5.Text = chiffre1b
newcalcul.chiffre6.Text = chiffre4h
End If

newcalcul.signe3.Text = "x"

ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
newcalcul.chiffre5.Text = chiffre4h
newcalcul.chiffre6.Text = chiffre1b
Else
newcalcul.chiffre5.Text = chiffre1b
newcalcul.chiffre6.Text = chiffre4h
End If
newcalcul.signe3.Text = ":"


End If
End If
' A missing neighbour blanks its row with "/" and disables its result field; the total is disabled
' only when both extra rows are missing, leaving row one alone.
If trd1 = 0 Then
newcalcul.chiffre3.Text = "/"
newcalcul.chiffre4.Text = "/"
newcalcul.resultat2.Text = "/"
newcalcul.resultat2.Enabled = False
End If
If trh1 = 0 Then
newcalcul.chiffre5.Text = "/"
newcalcul.chiffre6.Text = "/"
newcalcul.resultat3.Text = "/"
newcalcul.resultat3.Enabled = False
End If
If trd1 = 0 And trh1 = 0 Then
newcalcul.total.Text = "/"
newcalcul.total.Enabled = False
End If
' When chiffremultiple is 1, each operand gets an "n x" prefix built from nombrechiffre, but only
' in the rows that were filled above.
If chiffremultiple = 1 Then
newcalcul.m1.Text = CStr(nombrechiffre) + " " + "x"
newcalcul.m2.Text = CStr(nombrechiffre) + " " + "x"
If trd1 = 1 Then
newcalcul.m3.Text = CStr(nombrechiffre) + " " + "x"
newcalcul.m4.Text = CStr(nombrechiffre) + " " + "x"
End If
If trh1 = 1 Then
newcalcul.m5.Text = CStr(nombrechiffre) + " " + "x"
newcalcul.m6.Text = CStr(nombrechiffre) + " " + "x"
End If

End If
End If
'recherche d'un triangle accolé à gauche
If trg1 = 0 Then 
' Second placement, tried only when the first did not snap: the piece goes 30 pixels left of a
' placed piece within the same ±10 window, and that piece's left side (g) must have couleur 3 or
' 4.
For a = 1 To 61
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
couleur_triangle()

If triangle11_1.Top - ctrl.Top <= 10 And triangle11_1.Top - ctrl.Top >= -10 And triangle11_1.Left - (ctrl.Left - 30) <= 10 And triangle11_1.Left - (ctrl.Left - 30) >= -10 Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "g"
chiffrage()
chiffre2g = chiffreg
triangle11_1.Top = ctrl.Top
triangle11_1.Left = ctrl.Left - 30
triangle11_1.Enabled = False
trg2 = 1
' gauche is set to 1 only by this placement.
gauche = 1
Else
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
Exit Sub
End If

End If

End If
End If
Next
Next
Next
If trg2 = 1 Then

' Mirror of the first case: an exact neighbour 30 pixels to the left contributes its right-side
' (d) number for the second row.
For c = 1 To 61
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then

couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
couleur_triangle()

If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
chiffrage()
chiffre3d = chiffred
trd2 = 1
Else
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True
Exit Sub
End If

End If

End If
End If
Next
Next
Next

End If
'recherche d'un triangle sous le premier S5
If trg2 = 1 Then
' Below-neighbour search with the same rule as in the first placement, filling trh2.
For f = 1 To 61
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then

couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
couleur_triangle()
If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
chiffrage()
chiffre4h = chiffreh
trh2 = 1
Else
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If
'calcul du premier triangle S4
For h = 1 To 61
' Same overlap check, now for the position chosen by the second placement.
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then


If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
triangle11_1.Enabled = True
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True

Exit Sub

End If
End If
End If
Next
Next
Next

' Form for the left-of-a-piece placement: row one pairs chiffre2g with chiffre1d, row two pairs
' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b, under the same sign and
' ordering rules.
If trg2 = 1 Then
newcalcul2 = New calculseul
newcalcul2.Show()
Timer2.Enabled = True

valide.Text = "1"
If operation = 1 Then
newcalcul2.chiffre1.Text = chiffre2g
newcalcul2.chiffre2.Text = chiffre1d
newcalcul2.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2g > chiffre1d Then
newcalcul2.chiffre1.Text = chiffre2g
newcalcul2.chiffre2.Text = chiffre1d
Else
newcalcul2.chiffre1.Text = chiffre1d
newcalcul2.chiffre2.Text = chiffre2g
End If
newcalcul2.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul2.chiffre1.Text = chiffre2g
newcalcul2.chiffre2.Text = chiffre1d
Else
newcalcul2.chiffre1.Text = chiffre1d
newcalcul2.chiffre2.Text = chiffre2g
End If

newcalcul2.signe1.Text = "x"

ElseIf operation = 4 Then
If chiffre2g > chiffre1d Then
newcalcul2.chiffre1.Text = chiffre2g
newcalcul2.chiffre2.Text = chiffre1d
Else
newcalcul2.chiffre1.Text = chiffre1d
newcalcul2.chiffre2.Text = chiffre2g
End If
newcalcul2.signe1.Text = ":"

End If


If trd2 = 1 Then
If operation = 1 Then
newcalcul2.chiffre3.Text = chiffre3d
newcalcul2.chiffre4.Text = chiffre1g
newcalcul2.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
newcalcul2.chiffre3.Text = chiffre3d
newcalcul2.chiffre4.Text = chiffre1g
Else
newcalcul2.chiffre3.Text = chiffre1g
newcalcul2.chiffre4.Text = chiffre3d
End If
newcalcul2.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul2.chiffre3.Text = chiffre3d
newcalcul2.chiffre4.Text = chiffre1g
Else
newcalcul2.chiffre3.Text = chiffre1g
newcalcul2.chiffre4.Text = chiffre3d
End If
newcalcul2.signe2.Text = "x"

ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
newcalcul2.chiffre3.Text = chiffre3d
newcalcul2.chiffre4.Text = chiffre1g
Else
newcalcul2.chiffre3.Text = chiffre1g
newcalcul2.chiffre4.Text = chiffre3d
End If
newcalcul2.signe2.Text = ":"

End If
End If
If trh2 = 1 Then
If operation = 1 Then
newcalcul2.chiffre5.Text = chiffre4h
newcalcul2.chiffre6.Text = chiffre1b
newcalcul2.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
newcalcul2.chiffre5.Text = chiffre4h
newcalcul2.chiffre6.Text = chiffre1b
Else
newcalcul2.chiffre5.Text = chiffre1b
newcalcul2.chiffre6.Text = chiffre4h
End If
newcalcul2.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul2.chiffre5.Text = chiffre4h
newcalcul2.chiffre6.Text = chiffre1b
Else
newcalcul2.chiffre5.Text = chiffre1b
newcalcul2.chiffre6.Text = chiffre4h
End If

newcalcul2.signe3.Text = "x"

ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
newcalcul2.chiffre5.Text = chiffre4h
newcalcul2.chiffre6.Text = chiffre1b
Else
newcalcul2.chiffre5.Text = chiffre1b
newcalcul2.chiffre6.Text = chiffre4h
End If
newcalcul2.signe3.Text = ":"

End If
End If
If trd2 = 0 Then
newcalcul2.chiffre3.Text = "/"
newcalcul2.chiffre4.Text = "/"
newcalcul2.resultat2.Text = "/"
newcalcul2.resultat2.Enabled = False
End If
If trh2 = 0 Then
newcalcul2.chiffre5.Text = "/"
newcalcul2.chiffre6.Text = "/"
newcalcul2.resultat3.Text = "/"
newcalcul2.resultat3.Enabled = False
End If
If trd2 = 0 And trh2 = 0 Then
newcalcul2.total.Text = "/"
newcalcul2.total.Enabled = False
End If
If chiffremultiple = 1 Then
newcalcul2.m1.Text = CStr(nombrechiffre) + " " + "x"
newcalcul2.m2.Text = CStr(nombrechiffre) + " " + "x"
If trd2 = 1 Then
newcalcul2.m3.Text = CStr(nombrechiffre) + " " + "x"
newcalcul2.m4.Text = CStr(nombrechiffre) + " " + "x"
End If
If trh2 = 1 Then
newcalcul2.m5.Text = CStr(nombrechiffre) + " " + "x"
newcalcul2.m6.Text = CStr(nombrechiffre) + " " + "x"
End If

End If
End If
End If
'recherche triangle au dessus S4
If trg1 = 0 And trg2 = 0 Then
' Third placement, only when neither side placement snapped: the piece snaps 53 pixels above a
' placed piece, whose h side needs couleur 2 or 4.
For a = 1 To 61
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
couleur_triangle()

' Window check on Top - ctrl.Top + 53: with ctrl.Top = 200 and a drop at Top 140 the value is -7,
' so the piece moves to 147; Left must also be within ±10 of the candidate's.
If triangle11_1.Top - ctrl.Top + 53 <= 10 And triangle11_1.Top - ctrl.Top + 53 >= -10 And triangle11_1.Left - ctrl.Left <= 10 And triangle11_1.Left - ctrl.Left >= -10 Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "h"
chiffrage()
chiffre2h = chiffreh
triangle11_1.Top = ctrl.Top - 53
triangle11_1.Left = ctrl.Left
triangle11_1.Enabled = False
trg3 = 1
Else
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
Exit Sub
End If

End If

End If
End If
Next
Next
Next
If trg3 = 1 Then

' An exact neighbour 30 pixels to the left gives chiffre3d and sets trd3.
For c = 1 To 61
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then

couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
couleur_triangle()

If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
chiffrage()
chiffre3d = chiffred
trd3 = 1
Else
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True
Exit Sub
End If

End If

End If
End If
Next
Next
Next

End If
' An exact neighbour 30 pixels to the right also sets trd3, storing chiffre3g.
If trg3 = 1 Then
For f = 1 To 61
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then

couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
couleur_triangle()
If triangle11_1.Left + 30 = ctrl3.Left And triangle11_1.Top = ctrl3.Top Then
If couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
chiffrage()
chiffre3g = chiffreg
trd3 = 1
Else
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If
'calcul du premier triangle S4
For h = 1 To 61
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then


If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
triangle11_1.Enabled = True
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
triangle11_1.Enabled = True

Exit Sub

End If
End If
End If
Next
Next
Next

' Form for the above-a-piece placement: row one pairs chiffre2h with chiffre1b, and row two pairs
' chiffre3d with chiffre1g.
If trg3 = 1 Then
newcalcul3 = New calculseul
newcalcul3.Show()
Timer2.Enabled = True

valide.Text = "1"
If operation = 1 Then
newcalcul3.chiffre1.Text = chiffre2h
newcalcul3.chiffre2.Text = chiffre1b
newcalcul3.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2h > chiffre1b Then
newcalcul3.chiffre1.Text = chiffre2h
newcalcul3.chiffre2.Text = chiffre1b
Else
newcalcul3.chiffre1.Text = chiffre1b
newcalcul3.chiffre2.Text = chiffre2h
End If
newcalcul3.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul3.chiffre1.Text = chiffre2h
newcalcul3.chiffre2.Text = chiffre1b
Else
newcalcul3.chiffre1.Text = chiffre1b
newcalcul3.chiffre2.Text = chiffre2h
End If

newcalcul3.signe1.Text = "x"

ElseIf operation = 4 Then
If chiffre2h > chiffre1b Then
newcalcul3.chiffre1.Text = chiffre2h
newcalcul3.chiffre2.Text = chiffre1b
Else
newcalcul3.chiffre1.Text = chiffre1b
newcalcul3.chiffre2.Text = chiffre2h
End If
newcalcul3.signe1.Text = ":"

End If


If trd3 = 1 Then
If operation = 1 Then
newcalcul3.chiffre3.Text = chiffre3d
newcalcul3.chiffre4.Text = chiffre1g
newcalcul3.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
newcalcul3.chiffre3.Text = chiffre3d
newcalcul3.chiffre4.Text = chiffre1g
Else
newcalcul3.chiffre3.Text = chiffre1g
newcalcul3.chiffre4.Text = chiffre3d
End If
newcalcul3.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul3.chiffre3.Text = chiffre3d
newcalcul3.chiffre4.Text = chiffre1g
Else
newcalcul3.chiffre3.Text = chiffre1g
newcalcul3.chiffre4.Text = chiffre3d
End If

newcalcul3.signe2.Text = "x"

ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
newcalcul3.chiffre3.Text = chiffre3d
newcalcul3.chiffre4.Text = chiffre1g
Else
newcalcul3.chiffre3.Text = chiffre1g
newcalcul3.chiffre4.Text = chiffre3d
End If
newcalcul3.signe2.Text = ":"

End If
End If
If trh3 = 1 Then
If operation = 1 Then
newcalcul3.chiffre5.Text = chiffre4h
newcalcul3.chiffre6.Text = chiffre1b
newcalcul3.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
newcalcul3.chiffre5.Text = chiffre4h
newcalcul3.chiffre6.Text = chiffre1b
Else
newcalcul3.chiffre5.Text = chiffre1b
newcalcul3.chiffre6.Text = chiffre4h
End If
newcalcul3.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2 * Rnd()) + 1)
If mul = 1 Then
newcalcul3.chiffre5.Text = chiffre4h
newcalcul3.chiffre6.Text = chiffre1b
Else
newcalcul3.chiffre5.Text = chiffre1b
newcalcul3.chiffre6.Text = chiffre4h
End If
newcalcul3.signe3.Text = "x"

ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
newcalcul3.chiffre5.Text = chiffre4h
newcalcul3.chiffre6.Text = chiffre1b
Else
newcalcul3.chiffre5.Text = chiffre1b
newcalcul3.chiffre6.Text = chiffre4h
End If
newcalcul3.signe3.Text = ":"

End If
End If
If trd3 = 0 Then
newcalcul3.chiffre3.Text = "/"
newcalcul3.chiffre4.Text = "/"
newcalcul3.resultat2.Text = "/"
newcalcul3.resultat2.Enabled = False
End If
If trh3 = 0 Then
newcalcul3.chiffre5.Text = "/"
newcalcul3.chiffre6.Text = "/"
newcalcul3.resultat3.Text = "/"
newcalcul3.resultat3.Enabled = False
End If
If trd3 = 0 And trh3 = 0 Then
newcalcul3.total.Text = "/"
newcalcul3.total.Enabled = False
End If
If chiffremultiple = 1 Then
newcalcul3.m1.Text = CStr(nombrechiffre) + " " + "x"
newcalcul3.m2.Text = CStr(nombrechiffre) + " " + "x"
If trd3 = 1 Then
newcalcul3.m3.Text = CStr(nombrechiffre) + " " + "x"
newcalcul3.m4.Text = CStr(nombrechiffre) + " " + "x"
End If
If trh3 = 1 Then
newcalcul3.m5.Text = CStr(nombrechiffre) + " " + "x"
newcalcul3.m6.Text = CStr(nombrechiffre) + " " + "x"
End If

End If
End If

End If
' Any successful snap adds one to compteurtriangle and shows the count in compteur; drops cut
' short by Exit Sub never reach this point.
If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
compteurtriangle = compteurtriangle + 1
compteur.Text = compteurtriangle
End If
' With no snap at all, the piece returns to triangle11_2's position; this call never disabled it.
If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
triangle11_1.Top = triangle11_2.Top
triangle11_1.Left = triangle11_2.Left
End If

End Sub
End Class
