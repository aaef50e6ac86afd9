' Decides where a dropped triangle piece lands and builds the arithmetic exercise for that drop.
' Unless the right button was released, three placements are tried in turn: just right of an
' already placed piece, just left of one, or on top of one. Each placement snaps within 10 pixels
' and is kept only if couleur_triangle reports an allowed colour for the touching edge. An
' accepted placement then looks for exact further neighbours, reads their values through chiffrage
' into shared chiffre fields and sets the matching tr flags. The drop ends with a new calculseul
' window pairing this piece's own values with the neighbours' under the shared operation mode, or
' with the piece sent back to triangle42_2's position.
Partial Public Class seul
Inherits Form
''' <summary>
''' Runs on release of any button. The right button swaps this piece for triangle42_4, and the left
''' button ends the drag. The snapping below does not run after a right release.
''' </summary>
Private Sub triangle42_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_3.MouseUpEvent
If e.button = 2 Then
triangle42_3.Visible = False
triangle42_4.Visible = True
triangle42_4.BringToFront()
Exit Sub
End If
' Only button values 1 and 2 are tested, so a release with any other value skips both branches yet
' still runs all the snapping below, leaving _mouseDown as it was.
If e.button = 1 Then
_mouseDown = False
End If
' These flags are shared fields, not locals, and each is later tested against 1, so all nine must
' be cleared here or a previous drop would carry over; trg, trd and trh record the first, side and
' lower neighbour for cases 1, 2 and 3.
trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0
' The piece's own values for its left, right and lower edges; each is paired below with the value
' of the neighbour touching that edge, such as chiffre1g with chiffre2d when the piece lies right
' of a neighbour.
chiffre1g = 7
chiffre1d = 3
chiffre1b = 7
' Neighbour candidates are only names ending in _2, _4 or _6 for rows 1 to 61, and each name costs
' a full pass over Panel1's direct children; a name with no control finds nothing and is skipped.
For a = 1 To 61
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
' A disabled control is a piece already placed, and the height test keeps only pieces whose Top is
' more than one triangle height above socle1, so anything lower is never a first snap target.
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
' Mid from position 9 skips the eight letters of "triangle", so triangle5_4 yields the key
' coul5_4d; couleur is read right after couleur_triangle runs with this key set.
couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
couleur_triangle()
' Snap window of plus or minus 10 pixels around the spot 30 pixels right of the neighbour:
' neighbour at Left 100, Top 200 and piece at Left 135, Top 195 give 5 and -5, so the piece snaps
' to Left 130, Top 200.
If triangle42_3.Top - ctrl.Top <= 10 And triangle42_3.Top - ctrl.Top >= -10 And triangle42_3.Left - (ctrl.Left + 30) <= 10 And triangle42_3.Left - (ctrl.Left + 30) >= -10 Then
'triangle à droite
If couleur = 1 Or couleur = 4 Then
' Only couleur 1 or 4 passes here; chiffre gets the same key as couleur1, so chiffred, copied
' right after chiffrage runs, comes from the same neighbour.
chiffre = "coul" & Mid(triangle, 9, 12) & "d"
chiffrage()
chiffre2d = chiffred
triangle42_3.Top = ctrl.Top
triangle42_3.Left = ctrl.Left + 30
' Disabling the piece gives it the placed marker the scans look for; the loop does not stop at
' this match, and later candidates are compared with the snapped position.
triangle42_3.Enabled = False
trg1 = 1
Else
' A refused colour sends the piece back onto triangle42_2 and leaves the handler before any
' counter or window is touched.
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
Exit Sub
End If
End If
End If
End If
Next
Next
Next
'calcul s'il y a un triangle à gauche de la première rangée
If trg1 = 1 Then
' Follow-up scans demand exact equality, which relies on the snap having copied a neighbour's
' coordinates; here the partner sits 30 pixels to the right, on the side opposite the first
' neighbour, and no socle1 height limit applies.
For c = 1 To 61
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
couleur_triangle()
If triangle42_3.Left + 30 = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
' Any couleur from 1 to 4 is accepted on this partner's left side, so only a value outside that
' range makes the piece return.
If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
chiffrage()
chiffre3g = chiffreg
trd1 = 1
Else
' The piece is re-enabled so it can be dragged again; trg1 stays 1, but the exit comes before the
' counter or any window is reached.
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If

'calcul s'il y a un triangle en dessous de la première rangée
If trg1 = 1 Then
' The lower neighbour must sit exactly 53 pixels down at the same Left, the vertical step used
' throughout this handler, and its h side must be colour 2 or 4.
For f = 1 To 61
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
couleur_triangle()
If triangle42_3.Top + 53 = ctrl3.Top And triangle42_3.Left = ctrl3.Left Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
chiffrage()
chiffre4h = chiffreh
trh1 = 1
Else
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If
'rend invisible le dernier triangle 
For h = 1 To 61
' Placed pieces with suffixes 1, 3 and 5 are checked for sitting on exactly the same spot; finding
' one sends the piece back and exits, even though flags were already set.
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
' triangle42_3 has suffix 3 and is disabled once snapped, so the name test keeps it from matching
' itself.
If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then
triangle42_3.Enabled = True
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
Next
Next
Next

'************ apres tous les calculs *********
'si rien du au triangle original
If trg1 = 1 Then
' Reached only when the first neighbour was accepted and no rejection exit fired; a new calculseul
' form is created and shown for each such drop, never reused.
Dim tablissimulteur25 As New calculseul
tablissimulteur25.Show()
Me.Timer2.Enabled = True
valide.Text = 1
'construit les calculs
'ligne du haut
If operation = 1 Then
' operation picks the sign: 1 adds in fixed order, 2 and 4 put the larger value first, 3 orders at
' random, and any other value leaves the top-line cells as calculseul created them.
tablissimulteur25.chiffre1.Text = chiffre2d
tablissimulteur25.chiffre2.Text = chiffre1g
tablissimulteur25.signe1.Text = "+"
ElseIf operation = 2 Then
' Larger first keeps the difference from going negative: chiffre2d 4 against chiffre1g 7 fails 4 >
' 7, so the line reads 7 - 4; equal values take the Else branch and show the same pair.
If chiffre2d > chiffre1g Then
tablissimulteur25.chiffre1.Text = chiffre2d
tablissimulteur25.chiffre2.Text = chiffre1g
Else
tablissimulteur25.chiffre1.Text = chiffre1g
tablissimulteur25.chiffre2.Text = chiffre2d
End If
tablissimulteur25.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
' Rnd gives a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2 with even odds after Randomize
' reseeds; 1 keeps the neighbour's value first, 2 swaps the pair.
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur25.chiffre1.Text = chiffre2d
tablissimulteur25.chiffre2.Text = chiffre1g
Else
tablissimulteur25.chiffre1.Text = chiffre1g
tablissimulteur25.chiffre2.Text = chiffre2d
End If
tablissimulteur25.signe1.Text = "x"
ElseIf operation = 4 Then
' Division uses the same larger-first order as subtraction, so values 3 and 6 show as 6 : 3.
If chiffre2d > chiffre1g Then
tablissimulteur25.chiffre1.Text = chiffre2d
tablissimulteur25.chiffre2.Text = chiffre1g
Else
tablissimulteur25.chiffre1.Text = chiffre1g
tablissimulteur25.chiffre2.Text = chiffre2d
End If
tablissimulteur25.signe1.Text = ":"
End If
'ligne du bas
If trd1 = 1 Then
' Second line pairs the side partner's chiffre3g with this piece's right-edge value chiffre1d
' under the same sign rules.
If operation = 1 Then
tablissimulteur25.chiffre3.Text = chiffre3g
tablissimulteur25.chiffre4.Text = chiffre1d
tablissimulteur25.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3g > chiffre1d Then
tablissimulteur25.chiffre3.Text = chiffre3g
tablissimulteur25.chiffre4.Text = chiffre1d
Else
tablissimulteur25.chiffre3.Text = chiffre1d
tablissimulteur25.chiffre4.Text = chiffre3g
End If
tablissimulteur25.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur25.chiffre3.Text = chiffre3g
tablissimulteur25.chiffre4.Text = chiffre1d
Else
tablissimulteur25.chiffre3.Text = chiffre1d
tablissimulteur25.chiffre4.Text = chiffre3g
End If
tablissimulteur25.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3g > chiffre1d Then
tablissimulteur25.chiffre3.Text = chiffre3g
tablissimulteur25.chiffre4.Text = chiffre1d
Else
tablissimulteur25.chiffre3.Text = chiffre1d
tablissimulteur25.chiffre4.Text = chiffre3g
End If
tablissimulteur25.signe2.Text = ":"
End If
End If
'ligne en haut
If trh1 = 1 Then
' Third line pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
If operation = 1 Then
tablissimulteur25.chiffre5.Text = chiffre4h
tablissimulteur25.chiffre6.Text = chiffre1b
tablissimulteur25.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
tablissimulteur25.chiffre5.Text = chiffre4h
tablissimulteur25.chiffre6.Text = chiffre1b
Else
tablissimulteur25.chiffre5.Text = chiffre1b
tablissimulteur25.chiffre6.Text = chiffre4h
End If
tablissimulteur25.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur25.chiffre5.Text = chiffre4h
tablissimulteur25.chiffre6.Text = chiffre1b
Else
tablissimulteur25.chiffre5.Text = chiffre1b
tablissimulteur25.chiffre6.Text = chiffre4h
End If
tablissimulteur25.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
tablissimulteur25.chiffre5.Text = chiffre4h
tablissimulteur25.chiffre6.Text = chiffre1b
Else
tablissimulteur25.chiffre5.Text = chiffre1b
tablissimulteur25.chiffre6.Text = chiffre4h
End If
tablissimulteur25.signe3.Text = ":"
End If
End If
'barre les chiffres dans le tablissimulteur si mauvais calculs donc = 0
If trd1 = 0 Then
' A line without its neighbour has its operands crossed out with / and its result box disabled, so
' no answer can be typed there.
tablissimulteur25.chiffre3.Text = "/"
tablissimulteur25.chiffre4.Text = "/"
tablissimulteur25.resultat2.Text = "/"
tablissimulteur25.resultat2.Enabled = False
End If
If trh1 = 0 Then
tablissimulteur25.chiffre5.Text = "/"
tablissimulteur25.chiffre6.Text = "/"
tablissimulteur25.resultat3.Text = "/"
tablissimulteur25.resultat3.Enabled = False
End If
' total is disabled only when both extra lines are missing; with either present it stays open.
If trd1 = 0 And trh1 = 0 Then
tablissimulteur25.total.Text = "/"
tablissimulteur25.total.Enabled = False
End If

'affiche le nombre si c'est un calcul répété
If chiffremultiple = 1 Then
' When chiffremultiple is 1, nombrechiffre followed by x labels each operand: m1 and m2 always, m3
' to m6 only for lines whose neighbour was found.
tablissimulteur25.m1.Text = nombrechiffre & " x"
tablissimulteur25.m2.Text = nombrechiffre & " x"
If trd1 = 1 Then
tablissimulteur25.m3.Text = nombrechiffre & " x"
tablissimulteur25.m4.Text = nombrechiffre & " x"
End If
If trh1 = 1 Then
tablissimulteur25.m5.Text = nombrechiffre & " x"
tablissimulteur25.m6.Text = nombrechiffre & " x"
End If
End If

End If

'si rien du au triangle original
If trg1 = 0 Then

'calcul s'il y a un triangle à gauche du triangle original

For a = 1 To 61
' Case 2 runs only when case 1 found nothing and aims 30 pixels left of each placed piece:
' neighbour at Left 100 and piece at Left 65 give 65 - 70 = -5, within range, so the piece snaps
' to Left 70.
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
' The neighbour's left side is now the touching edge, so its g key is read and any couleur 1 to 4
' passes.
couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
couleur_triangle()
If triangle42_3.Top - ctrl.Top <= 10 And triangle42_3.Top - ctrl.Top >= -10 And (triangle42_3.Left - (ctrl.Left - 30) <= 10) And (triangle42_3.Left - (ctrl.Left - 30) >= -10) Then
'triangle à gauche
If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "g"
chiffrage()
chiffre2g = chiffreg
triangle42_3.Top = ctrl.Top
triangle42_3.Left = ctrl.Left - 30
triangle42_3.Enabled = False
trg2 = 1
' gauche is set only in this case and is not cleared at the start of this handler.
gauche = 1
Else
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
Exit Sub
End If
End If
End If
End If
Next
Next
Next
'calcul s'il y a un triangle à gauche de la première rangée si triangle original à gauche
If trg2 = 1 Then
' The partner must sit exactly 30 pixels further left, against this piece's left edge, with its d
' side colour 1 or 4.
For c = 1 To 61
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
couleur_triangle()
If triangle42_3.Left - 30 = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
chiffrage()
chiffre3d = chiffred
trd2 = 1
Else
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If

'calcul s'il y a un triangle en dessous de la première rangée si triangle original à gauche
If trg2 = 1 Then
' Same lower-neighbour test as case 1: exactly 53 pixels down, h side colour 2 or 4, value stored
' in chiffre4h.
For f = 1 To 61
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
couleur_triangle()
If triangle42_3.Top + 53 = ctrl3.Top And triangle42_3.Left = ctrl3.Left Then
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
chiffrage()
chiffre4h = chiffreh
trh2 = 1
Else
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If
'rend invisible le dernier triangle 
For h = 1 To 61
' Same-spot check for case 2; an occupant sends the piece back before any window opens.
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then
triangle42_3.Enabled = True
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
Next
Next
Next
'calcul s'il y a un triangle à gauche du triangle original mais aussi un triangle à droite
If trg2 = 1 Then
' Case 2 window: chiffre2g with chiffre1d on top, chiffre3d with chiffre1g second, chiffre4h with
' chiffre1b third, all with the ordering rules of case 1.
Dim tablissimulteur26 As New calculseul
tablissimulteur26.Show()
Me.Timer2.Enabled = True
valide.Text = 1
'construit les calculs
'ligne du haut
If operation = 1 Then
tablissimulteur26.chiffre1.Text = chiffre2g
tablissimulteur26.chiffre2.Text = chiffre1d
tablissimulteur26.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2g > chiffre1d Then
tablissimulteur26.chiffre1.Text = chiffre2g
tablissimulteur26.chiffre2.Text = chiffre1d
Else
tablissimulteur26.chiffre1.Text = chiffre1d
tablissimulteur26.chiffre2.Text = chiffre2g
End If
tablissimulteur26.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur26.chiffre1.Text = chiffre2g
tablissimulteur26.chiffre2.Text = chiffre1d
Else
tablissimulteur26.chiffre1.Text = chiffre1d
tablissimulteur26.chiffre2.Text = chiffre2g
End If
tablissimulteur26.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2g > chiffre1d Then
tablissimulteur26.chiffre1.Text = chiffre2g
tablissimulteur26.chiffre2.Text = chiffre1d
Else
tablissimulteur26.chiffre1.Text = chiffre1d
tablissimulteur26.chiffre2.Text = chiffre2g
End If
tablissimulteur26.signe1.Text = ":"
End If
'ligne du bas
If trd2 = 1 Then
If operation = 1 Then
tablissimulteur26.chiffre3.Text = chiffre3d
tablissimulteur26.chiffre4.Text = chiffre1g
tablissimulteur26.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
tablissimulteur26.chiffre3.Text = chiffre3d
tablissimulteur26.chiffre4.Text = chiffre1g
Else
tablissimulteur26.chiffre3.Text = chiffre1g
tablissimulteur26.chiffre4.Text = chiffre3d
End If
tablissimulteur26.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur26.chiffre3.Text = chiffre3d
tablissimulteur26.chiffre4.Text = chiffre1g
Else
tablissimulteur26.chiffre3.Text = chiffre1g
tablissimulteur26.chiffre4.Text = chiffre3d
End If
tablissimulteur26.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
tablissimulteur26.chiffre3.Text = chiffre3d
tablissimulteur26.chiffre4.Text = chiffre1g
Else
tablissimulteur26.chiffre3.Text = chiffre1g
tablissimulteur26.chiffre4.Text = chiffre3d
End If
tablissimulteur26.signe2.Text = ":"
End If
End If
'ligne en haut
If trh2 = 1 Then
If operation = 1 Then
tablissimulteur26.chiffre5.Text = chiffre4h
tablissimulteur26.chiffre6.Text = chiffre1b
tablissimulteur26.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
tablissimulteur26.chiffre5.Text = chiffre4h
tablissimulteur26.chiffre6.Text = chiffre1b
Else
tablissimulteur26.chiffre5.Text = chiffre1b
tablissimulteur26.chiffre6.Text = chiffre4h
End If
tablissimulteur26.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur26.chiffre5.Text = chiffre4h
tablissimulteur26.chiffre6.Text = chiffre1b
Else
tablissimulteur26.chiffre5.Text = chiffre1b
tablissimulteur26.chiffre6.Text = chiffre4h
End If
tablissimulteur26.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
tablissimulteur26.chiffre5.Text = chiffre4h
tablissimulteur26.chiffre6.Text = chiffre1b
Else
tablissimulteur26.chiffre5.Text = chiffre1b
tablissimulteur26.chiffre6.Text = chiffre4h
End If
tablissimulteur26.signe3.Text = ":"
End If
End If
'barre les chiffres dans le tablissimulteur si mauvais calculs donc = 0
If trd2 = 0 Then
' Missing lines in the case 2 window are crossed out and their result boxes disabled, as in case
' 1.
tablissimulteur26.chiffre3.Text = "/"
tablissimulteur26.chiffre4.Text = "/"
tablissimulteur26.resultat2.Text = "/"
tablissimulteur26.resultat2.Enabled = False
End If
If trh2 = 0 Then
tablissimulteur26.chiffre5.Text = "/"
tablissimulteur26.chiffre6.Text = "/"
tablissimulteur26.resultat3.Text = "/"
tablissimulteur26.resultat3.Enabled = False
End If
If trd2 = 0 And trh2 = 0 Then
tablissimulteur26.total.Text = "/"
tablissimulteur26.total.Enabled = False
End If

'affiche le nombre si c'est un calcul répété
If chiffremultiple = 1 Then
' Repetition labels for case 2 follow the same rule: m1 and m2 always, the others only for lines
' that have a neighbour.
tablissimulteur26.m1.Text = nombrechiffre & " x"
tablissimulteur26.m2.Text = nombrechiffre & " x"
If trd2 = 1 Then
tablissimulteur26.m3.Text = nombrechiffre & " x"
tablissimulteur26.m4.Text = nombrechiffre & " x"
End If
If trh2 = 1 Then
tablissimulteur26.m5.Text = nombrechiffre & " x"
tablissimulteur26.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
'calcul s'il y a un triangle à droite mais pas à gauche du triangle original
If trg1 = 0 And trg2 = 0 Then
'calcul s'il y a un triangle à droite du triangle original
For a = 1 To 61
' Case 3 runs only when neither side placement worked and sets the piece on top of a placed one:
' neighbour Top 300 and piece Top 250 give 250 - 300 + 53 = 3, so it snaps to Top 247 at the
' neighbour's Left.
For b = 2 To 6 Step 2
triangle = "triangle" & a & "_" & b
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
' The neighbour's upper side is the touching edge here, so its h key is read and only couleur 2 or
' 4 passes.
couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
couleur_triangle()
If triangle42_3.Top - ctrl.Top + 53 <= 10 And triangle42_3.Top - ctrl.Top + 53 >= -10 And triangle42_3.Left - ctrl.Left <= 10 And triangle42_3.Left - ctrl.Left >= -10 Then
'triangle à droite
If couleur = 2 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle, 9, 12) & "h"
chiffrage()
chiffre2h = chiffreh
triangle42_3.Top = ctrl.Top - 53
triangle42_3.Left = ctrl.Left
triangle42_3.Enabled = False
trg3 = 1
Else
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
Exit Sub
End If
End If
End If
End If
Next
Next
Next
'calcul s'il y a un triangle à droite de la première rangée pour le triangle original
If trg3 = 1 Then
' A partner exactly 30 pixels to the left with d colour 1 or 4 supplies chiffre3d and sets trd3.
For c = 1 To 61
For d = 2 To 6 Step 2
triangle2 = "triangle" & c & "_" & d
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = False Then
couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
couleur_triangle()
If triangle42_3.Left - 30 = ctrl2.Left And triangle42_3.Top = ctrl2.Top Then
If couleur = 1 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
chiffrage()
chiffre3d = chiffred
trd3 = 1
Else
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If


'calcul s'il y a un triangle à gauche du triangle original
If trg3 = 1 Then
' A partner exactly 30 pixels to the right with any g colour 1 to 4 supplies chiffre3g and sets
' the same trd3 flag.
For f = 1 To 61
For g = 2 To 6 Step 2
triangle3 = "triangle" & f & "_" & g
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = False Then
couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
couleur_triangle()
If triangle42_3.Left + 30 = ctrl3.Left And triangle42_3.Top = ctrl3.Top Then
If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
chiffrage()
chiffre3g = chiffreg
trd3 = 1
Else
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
End If
Next
Next
Next
End If

'rend invisible le dernier triangle 
For h = 1 To 61
' Same-spot check for case 3, with the same early exit as the other cases.
For i = 1 To 5 Step 2
triangle4 = "triangle" & h & "_" & i
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = False Then
If triangle42_3.Top = ctrl4.Top And triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then
triangle42_3.Enabled = True
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
triangle42_3.Enabled = True
Exit Sub
End If
End If
End If
Next
Next
Next
'calcul s'il y a un triangle à droite mais pas à gauche du triangle original
If trg3 = 1 Then
' Case 3 window: the top line pairs the lower neighbour's chiffre2h with this piece's chiffre1b
' under the shared operation rules.
Dim tablissimulteur27 As New calculseul
tablissimulteur27.Show()
Me.Timer2.Enabled = True
valide.Text = 1
'construit les calculs
'ligne du haut
If operation = 1 Then
tablissimulteur27.chiffre1.Text = chiffre2h
tablissimulteur27.chiffre2.Text = chiffre1b
tablissimulteur27.signe1.Text = "+"
ElseIf operation = 2 Then
If chiffre2h > chiffre1b Then
tablissimulteur27.chiffre1.Text = chiffre2h
tablissimulteur27.chiffre2.Text = chiffre1b
Else
tablissimulteur27.chiffre1.Text = chiffre1b
tablissimulteur27.chiffre2.Text = chiffre2h
End If
tablissimulteur27.signe1.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur27.chiffre1.Text = chiffre2h
tablissimulteur27.chiffre2.Text = chiffre1b
Else
tablissimulteur27.chiffre1.Text = chiffre1b
tablissimulteur27.chiffre2.Text = chiffre2h
End If
tablissimulteur27.signe1.Text = "x"
ElseIf operation = 4 Then
If chiffre2h > chiffre1b Then
tablissimulteur27.chiffre1.Text = chiffre2h
tablissimulteur27.chiffre2.Text = chiffre1b
Else
tablissimulteur27.chiffre1.Text = chiffre1b
tablissimulteur27.chiffre2.Text = chiffre2h
End If
tablissimulteur27.signe1.Text = ":"
End If
'ligne du bas
If trd3 = 1 Then
If operation = 1 Then
tablissimulteur27.chiffre3.Text = chiffre3d
tablissimulteur27.chiffre4.Text = chiffre1g
tablissimulteur27.signe2.Text = "+"
ElseIf operation = 2 Then
If chiffre3d > chiffre1g Then
tablissimulteur27.chiffre3.Text = chiffre3d
tablissimulteur27.chiffre4.Text = chiffre1g
Else
tablissimulteur27.chiffre3.Text = chiffre1g
tablissimulteur27.chiffre4.Text = chiffre3d
End If
tablissimulteur27.signe2.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur27.chiffre3.Text = chiffre3d
tablissimulteur27.chiffre4.Text = chiffre1g
Else
tablissimulteur27.chiffre3.Text = chiffre1g
tablissimulteur27.chiffre4.Text = chiffre3d
End If
tablissimulteur27.signe2.Text = "x"
ElseIf operation = 4 Then
If chiffre3d > chiffre1g Then
tablissimulteur27.chiffre3.Text = chiffre3d
tablissimulteur27.chiffre4.Text = chiffre1g
Else
tablissimulteur27.chiffre3.Text = chiffre1g
tablissimulteur27.chiffre4.Text = chiffre3d
End If
tablissimulteur27.signe2.Text = ":"
End If
End If
'ligne en haut
If trh3 = 1 Then
If operation = 1 Then
tablissimulteur27.chiffre5.Text = chiffre4h
tablissimulteur27.chiffre6.Text = chiffre1b
tablissimulteur27.signe3.Text = "+"
ElseIf operation = 2 Then
If chiffre4h > chiffre1b Then
tablissimulteur27.chiffre5.Text = chiffre4h
tablissimulteur27.chiffre6.Text = chiffre1b
Else
tablissimulteur27.chiffre5.Text = chiffre1b
tablissimulteur27.chiffre6.Text = chiffre4h
End If
tablissimulteur27.signe3.Text = "-"
ElseIf operation = 3 Then
Randomize()
mul = Int((2) * Rnd() + 1)
If mul = 1 Then
tablissimulteur27.chiffre5.Text = chiffre4h
tablissimulteur27.chiffre6.Text = chiffre1b
Else
tablissimulteur27.chiffre5.Text = chiffre1b
tablissimulteur27.chiffre6.Text = chiffre4h
End If
tablissimulteur27.signe3.Text = "x"
ElseIf operation = 4 Then
If chiffre4h > chiffre1b Then
tablissimulteur27.chiffre5.Text = chiffre4h
tablissimulteur27.chiffre6.Text = chiffre1b
Else
tablissimulteur27.chiffre5.Text = chiffre1b
tablissimulteur27.chiffre6.Text = chiffre4h
End If
tablissimulteur27.signe3.Text = ":"
End If
End If
'barre les chiffres dans le tablissimulteur si mauvais calculs donc = 0
If trd3 = 0 Then
tablissimulteur27.chiffre3.Text = "/"
tablissimulteur27.chiffre4.Text = "/"
tablissimulteur27.resultat2.Text = "/"
tablissimulteur27.resultat2.Enabled = False
End If
If trh3 = 0 Then
tablissimulteur27.chiffre5.Text = "/"
tablissimulteur27.chiffre6.Text = "/"
tablissimulteur27.resultat3.Text = "/"
tablissimulteur27.resultat3.Enabled = False
End If
If trd3 = 0 And trh3 = 0 Then
tablissimulteur27.total.Text = "/"
tablissimulteur27.total.Enabled = False
End If

'affiche le nombre si c'est un calcul répété
If chiffremultiple = 1 Then
' Repetition labels for case 3 follow the same rule as the other two windows.
tablissimulteur27.m1.Text = nombrechiffre & " x"
tablissimulteur27.m2.Text = nombrechiffre & " x"
If trd3 = 1 Then
tablissimulteur27.m3.Text = nombrechiffre & " x"
tablissimulteur27.m4.Text = nombrechiffre & " x"
End If
If trh3 = 1 Then
tablissimulteur27.m5.Text = nombrechiffre & " x"
tablissimulteur27.m6.Text = nombrechiffre & " x"
End If
End If
End If
End If
'incrémente le compteur de nombre de triangle quand on clique sur une flèche
If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
' At most one of the three cases can set its trg flag, so the counter grows by one per accepted
' drop; drops that left through an early exit never reach here.
compteurtriangle = compteurtriangle + 1
compteur.Text = compteurtriangle
End If

'si aucun triangle la flèche du triangle original disparait et réapparait sous le triangle original
If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
' With no neighbour found in any case, the piece goes back to triangle42_2's position and its
' Enabled state is left unchanged.
triangle42_3.Top = triangle42_2.Top
triangle42_3.Left = triangle42_2.Left
End If
'fin 
End Sub
End Class
