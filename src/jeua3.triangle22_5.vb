' Handles the mouse release on the draggable piece triangle22_5 inside Panel1. A right-button
' release swaps it for triangle22_6. Any other release tries to snap it beside an already placed
' piece, checks the colour codes on the touching edges, and opens a calculseul form holding the
' arithmetic pairs built from the edge numbers. Placement is tried in a fixed order: to the right
' of an anchor, then to its left, then on top of it, and each stage runs only if the earlier ones
' found nothing. Colour and number lookups go through shared fields: couleur1 or chiffre is set,
' couleur_triangle or chiffrage is called, and the result is read back from couleur or from
' chiffreg, chiffred or chiffreh. A colour mismatch or an overlap sends the piece back to
' triangle22_2's position and ends the handler; a successful snap increments compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Any release with a button other than 2 runs the placement logic. Only button 1 clears
    ''' _mouseDown, so a release with any other button reaches the snapping code with _mouseDown
    ''' unchanged.
    ''' </summary>
    Private Sub triangle22_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_5.MouseUpEvent
        
        ' Button code 2 swaps in triangle22_6 and brings it to the front. The rest of the handler
        ' does not run.
        If e.button = 2 Then
            triangle22_5.Visible = False
            triangle22_6.Visible = True
            triangle22_6.BringToFront()
            Exit Sub
        End If
        
        If e.button = 1 Then
            _mouseDown = False
        End If
        
        ' All nine flags are reset on every release. trg1, trg2 and trg3 record which anchoring
        ' stage succeeded. The matching trd and trh flags record whether a second or third
        ' touching neighbour was found in that stage. The form-filling and counting code below
        ' reads only these fresh values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own numbers on its left (g), right (d) and bottom (b) edges. Each
        ' is paired with the number on a neighbour's touching edge. For example, when the piece
        ' sits to the right of an anchor, chiffre1g = 2 is paired with the anchor's right-edge
        ' number.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 5
        
        ' Stage 1 looks for an anchor on the piece's left. It builds every name triangleA_B, with
        ' A from 1 to 61 and B in 2, 4, 6, and matches each against Panel1.Controls by name. That
        ' is 183 names, each compared with every control on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. They must also lie higher
                        ' than socle1.Top minus one triangle height; a piece whose Top is at or
                        ' below that line is not used as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle7_4" gives the key "coul7_4d" for that piece's right edge.
                            ' couleur_triangle runs for every disabled candidate before the
                            ' distance test, so couleur belongs to the candidate currently being
                            ' tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap tolerance is 10 pixels on each axis around the spot 30
                            ' pixels right of the anchor, at the same Top. Example: an anchor at
                            ' Left 200, Top 100 and a drop at Left 235, Top 108 give differences
                            ' of 5 and 8, both within range, so the piece moves to Left 230, Top
                            ' 100.
                            If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And triangle22_5.Left - (ctrl.Left + 30) <= 10 And triangle22_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Across this handler, code 4 is accepted on every edge. Codes 1,
                                ' 2 and 3 are each accepted on one edge key only: g takes 1, h
                                ' takes 2 and d takes 3.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the key in chiffre into a number that is
                                    ' read back from chiffred. The value is copied into chiffre2d
                                    ' before any later lookup overwrites the shared result.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle22_5.Top = ctrl.Top
                                    triangle22_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Both the overlap scan
                                    ' below and anchor scans like this one test for Enabled =
                                    ' False. The outer loops keep running after a match.
                                    triangle22_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle22_2's
                                    ' position and stops the handler at once, even if other
                                    ' candidates remain unscanned.
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        
        ' Stage 1b runs once the piece has snapped. A placed piece exactly 30 pixels to its right
        ' at the same Top is a second neighbour, and its left-edge (g) colour must be 1 or 4.
        ' Exact equality works here because the piece now sits on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle22_5.Left + 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's left-edge number is kept in chiffre3g;
                                        ' row 2 of the form pairs it with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        ' Unlike the stage 1 mismatch, this rejection re-enables
                                        ' the piece. That undoes the Enabled = False set when it
                                        ' snapped, so the piece can be dragged again.
                                        triangle22_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        
        ' Stage 1c checks for a placed piece exactly 53 pixels below, at the same Left. Its h
        ' colour must be 2 or 4, and its number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The value 53 is the vertical step between rows of pieces used
                                ' throughout this handler, just as 30 is the horizontal step.
                                If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        triangle22_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        
        ' The overlap check runs whether or not stage 1 snapped. Any disabled piece with suffix 1,
        ' 3 or 5 at exactly the same Top and Left causes a rejection. The name test excludes
        ' triangle22_5 itself: it has suffix 5 and, once snapped, is disabled at those same
        ' coordinates, so it would otherwise always match.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                triangle22_5.Enabled = True
                                triangle22_5.Top = triangle22_2.Top
                                triangle22_5.Left = triangle22_2.Left
                                triangle22_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown for each release that places the piece, and
        ' its labels are filled after Show. Row 1 is for the anchor, row 2 for the side neighbour
        ' and row 3 for the bottom neighbour.
        If trg1 = 1 Then
            
            Dim aff As New calculseul
            
            aff.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves row 1's labels as the form created them.
            If operation = 1 Then
                aff.chiffre1.Text = chiffre2d
                aff.chiffre2.Text = chiffre1g
                aff.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d = 3 with
                ' chiffre1g = 2 shows "3 - 2", while chiffre2d = 1 takes the Else branch and shows
                ' "2 - 1".
                If chiffre2d > chiffre1g Then
                    aff.chiffre1.Text = chiffre2d
                    aff.chiffre2.Text = chiffre1g
                Else
                    aff.chiffre1.Text = chiffre1g
                    aff.chiffre2.Text = chiffre2d
                End If
                aff.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd() lies in [0, 1), so Rnd() *
                ' 2 + 1 lies in [1, 3) and Int yields 1 or 2 with equal chance. A result of 1
                ' keeps the anchor's number first; 2 swaps the pair.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    aff.chiffre1.Text = chiffre2d
                    aff.chiffre2.Text = chiffre1g
                Else
                    aff.chiffre1.Text = chiffre1g
                    aff.chiffre2.Text = chiffre2d
                End If
                aff.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, shown with the ":"
                ' sign.
                If chiffre2d > chiffre1g Then
                    aff.chiffre1.Text = chiffre2d
                    aff.chiffre2.Text = chiffre1g
                Else
                    aff.chiffre1.Text = chiffre1g
                    aff.chiffre2.Text = chiffre2d
                End If
                aff.signe1.Text = ":"
            End If
            
            ' Row 2 pairs the right neighbour's left-edge number chiffre3g with the piece's own
            ' right number chiffre1d (6), using the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    aff.chiffre3.Text = chiffre3g
                    aff.chiffre4.Text = chiffre1d
                    aff.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        aff.chiffre3.Text = chiffre3g
                        aff.chiffre4.Text = chiffre1d
                    Else
                        aff.chiffre3.Text = chiffre1d
                        aff.chiffre4.Text = chiffre3g
                    End If
                    aff.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        aff.chiffre3.Text = chiffre3g
                        aff.chiffre4.Text = chiffre1d
                    Else
                        aff.chiffre3.Text = chiffre1d
                        aff.chiffre4.Text = chiffre3g
                    End If
                    aff.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        aff.chiffre3.Text = chiffre3g
                        aff.chiffre4.Text = chiffre1d
                    Else
                        aff.chiffre3.Text = chiffre1d
                        aff.chiffre4.Text = chiffre3g
                    End If
                    aff.signe2.Text = ":"
                End If
            End If
            
            ' Row 3 pairs the bottom neighbour's chiffre4h with the piece's own bottom number
            ' chiffre1b (5).
            If trh1 = 1 Then
                If operation = 1 Then
                    aff.chiffre5.Text = chiffre4h
                    aff.chiffre6.Text = chiffre1b
                    aff.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        aff.chiffre5.Text = chiffre4h
                        aff.chiffre6.Text = chiffre1b
                    Else
                        aff.chiffre5.Text = chiffre1b
                        aff.chiffre6.Text = chiffre4h
                    End If
                    aff.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        aff.chiffre5.Text = chiffre4h
                        aff.chiffre6.Text = chiffre1b
                    Else
                        aff.chiffre5.Text = chiffre1b
                        aff.chiffre6.Text = chiffre4h
                    End If
                    aff.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        aff.chiffre5.Text = chiffre4h
                        aff.chiffre6.Text = chiffre1b
                    Else
                        aff.chiffre5.Text = chiffre1b
                        aff.chiffre6.Text = chiffre4h
                    End If
                    aff.signe3.Text = ":"
                End If
            End If
            
            
            ' A row with no neighbour shows "/" in both operands and in its result box. The result
            ' box is also disabled so no answer can be typed there.
            If trd1 = 0 Then
                aff.chiffre3.Text = "/"
                aff.chiffre4.Text = "/"
                aff.resultat2.Text = "/"
                aff.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                aff.chiffre5.Text = "/"
                aff.chiffre6.Text = "/"
                aff.resultat3.Text = "/"
                aff.resultat3.Enabled = False
            End If
            ' The total box is blanked and disabled only when neither extra row is in use, leaving
            ' row 1 alone on the form.
            If trd1 = 0 And trh1 = 0 Then
                aff.total.Text = "/"
                aff.total.Enabled = False
            End If
            
            ' When chiffremultiple is 1, each active row's m labels get nombrechiffre followed by
            ' " x". Rows shown as "/" keep their m labels as created.
            If chiffremultiple = 1 Then
                aff.m1.Text = nombrechiffre & " x"
                aff.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    aff.m3.Text = nombrechiffre & " x"
                    aff.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    aff.m5.Text = nombrechiffre & " x"
                    aff.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        
        ' Stage 2 runs only when no stage 1 anchor was found. It mirrors stage 1, but the piece
        ' snaps 30 pixels to the left of an anchor, and the anchor's left-edge (g) colour must be
        ' 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 175,
                                ' Top 95 give 175 - 170 = 5 and 95 - 100 = -5, both within 10, so
                                ' the piece moves to Left 170, Top 100.
                                If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And triangle22_5.Left - (ctrl.Left - 30) <= 10 And triangle22_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_5.Top = ctrl.Top
                                        triangle22_5.Left = ctrl.Left - 30
                                        triangle22_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the piece was placed to the left of
                                        ' its anchor; nothing in this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            
            ' Stage 2b checks exactly 30 pixels to the left of the snapped piece for a placed
            ' neighbour whose right-edge (d) colour is 3 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Stage 2c repeats the bottom-neighbour test of stage 1c, filling chiffre4h and trh2.
            If trg2 = 1 Then
                
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            
            ' This is the same overlap rejection as in stage 1. It runs even when stage 2 found no
            ' anchor, in which case the piece is still at its drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            
            ' Row 1 now pairs the anchor's left-edge number chiffre2g with the piece's right
            ' number chiffre1d. Row 2 pairs the left neighbour's chiffre3d with the piece's left
            ' number chiffre1g. Row 3 is built as in stage 1.
            If trg2 = 1 Then
                Dim aff As New calculseul
                
                aff.Show()
                If operation = 1 Then
                    aff.chiffre1.Text = chiffre2g
                    aff.chiffre2.Text = chiffre1d
                    aff.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        aff.chiffre1.Text = chiffre2g
                        aff.chiffre2.Text = chiffre1d
                    Else
                        aff.chiffre1.Text = chiffre1d
                        aff.chiffre2.Text = chiffre2g
                    End If
                    aff.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        aff.chiffre1.Text = chiffre2g
                        aff.chiffre2.Text = chiffre1d
                    Else
                        aff.chiffre1.Text = chiffre1d
                        aff.chiffre2.Text = chiffre2g
                    End If
                    aff.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        aff.chiffre1.Text = chiffre2g
                        aff.chiffre2.Text = chiffre1d
                    Else
                        aff.chiffre1.Text = chiffre1d
                        aff.chiffre2.Text = chiffre2g
                    End If
                    aff.signe1.Text = ":"
                End If
                
                If trd2 = 1 Then
                    If operation = 1 Then
                        aff.chiffre3.Text = chiffre3d
                        aff.chiffre4.Text = chiffre1g
                        aff.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            aff.chiffre3.Text = chiffre3d
                            aff.chiffre4.Text = chiffre1g
                        Else
                            aff.chiffre3.Text = chiffre1g
                            aff.chiffre4.Text = chiffre3d
                        End If
                        aff.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            aff.chiffre3.Text = chiffre3d
                            aff.chiffre4.Text = chiffre1g
                        Else
                            aff.chiffre3.Text = chiffre1g
                            aff.chiffre4.Text = chiffre3d
                        End If
                        aff.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            aff.chiffre3.Text = chiffre3d
                            aff.chiffre4.Text = chiffre1g
                        Else
                            aff.chiffre3.Text = chiffre1g
                            aff.chiffre4.Text = chiffre3d
                        End If
                        aff.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        aff.chiffre5.Text = chiffre4h
                        aff.chiffre6.Text = chiffre1b
                        aff.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            aff.chiffre5.Text = chiffre4h
                            aff.chiffre6.Text = chiffre1b
                        Else
                            aff.chiffre5.Text = chiffre1b
                            aff.chiffre6.Text = chiffre4h
                        End If
                        aff.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            aff.chiffre5.Text = chiffre4h
                            aff.chiffre6.Text = chiffre1b
                        Else
                            aff.chiffre5.Text = chiffre1b
                            aff.chiffre6.Text = chiffre4h
                        End If
                        aff.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            aff.chiffre5.Text = chiffre4h
                            aff.chiffre6.Text = chiffre1b
                        Else
                            aff.chiffre5.Text = chiffre1b
                            aff.chiffre6.Text = chiffre4h
                        End If
                        aff.signe3.Text = ":"
                    End If
                End If
                
                
                
                ' Rows are blanked and disabled exactly as in stage 1, but keyed on trd2 and trh2.
                If trd2 = 0 Then
                    aff.chiffre3.Text = "/"
                    aff.chiffre4.Text = "/"
                    aff.resultat2.Text = "/"
                    aff.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    aff.chiffre5.Text = "/"
                    aff.chiffre6.Text = "/"
                    aff.resultat3.Text = "/"
                    aff.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    aff.total.Text = "/"
                    aff.total.Enabled = False
                End If
                
                If chiffremultiple = 1 Then
                    aff.m1.Text = nombrechiffre & " x"
                    aff.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        aff.m3.Text = nombrechiffre & " x"
                        aff.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        aff.m5.Text = nombrechiffre & " x"
                        aff.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        
        ' Stage 3 runs when neither side stage matched. It places the piece on top of an anchor,
        ' reading the anchor's h colour, which must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The test is on Top - ctrl.Top + 53, so the target Top is
                                ' ctrl.Top - 53. Example: an anchor at Top 100 and a drop at Top
                                ' 40 with a close Left give 40 - 100 + 53 = -7, within 10, so the
                                ' piece moves to Top 47.
                                If triangle22_5.Top - ctrl.Top + 53 <= 10 And triangle22_5.Top - ctrl.Top + 53 >= -10 And triangle22_5.Left - ctrl.Left <= 10 And triangle22_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle22_5.Top = ctrl.Top - 53
                                        triangle22_5.Left = ctrl.Left
                                        triangle22_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top
                                        triangle22_5.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Stage 3b checks exactly 30 pixels to the left for a placed neighbour with right-edge
            ' colour 3 or 4, storing its number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Stage 3c checks exactly 30 pixels to the right for a left-edge colour of 1 or 4,
            ' storing the number in chiffre3g. It sets the same trd3 flag as the left-side check,
            ' so both sides share row 2.
            If trg3 = 1 Then
                
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle22_5.Left + 30 = ctrl3.Left And triangle22_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            
            
            ' This is the same overlap rejection as in the earlier stages, applied to the stage 3
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            
            
            
            ' Row 1 pairs the anchor's number chiffre2h with the piece's own bottom number
            ' chiffre1b.
            If trg3 = 1 Then
                Dim aff As New calculseul
                aff.Show()
                If operation = 1 Then
                    aff.chiffre1.Text = chiffre2h
                    aff.chiffre2.Text = chiffre1b
                    aff.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        aff.chiffre1.Text = chiffre2h
                        aff.chiffre2.Text = chiffre1b
                    Else
                        aff.chiffre1.Text = chiffre1b
                        aff.chiffre2.Text = chiffre2h
                    End If
                    aff.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        aff.chiffre1.Text = chiffre2h
                        aff.chiffre2.Text = chiffre1b
                    Else
                        aff.chiffre1.Text = chiffre1b
                        aff.chiffre2.Text = chiffre2h
                    End If
                    aff.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        aff.chiffre1.Text = chiffre2h
                        aff.chiffre2.Text = chiffre1b
                    Else
                        aff.chiffre1.Text = chiffre1b
                        aff.chiffre2.Text = chiffre2h
                    End If
                    aff.signe1.Text = ":"
                End If
                
                If trd3 = 1 Then
                    If operation = 1 Then
                        aff.chiffre3.Text = chiffre3d
                        aff.chiffre4.Text = chiffre1g
                        aff.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            aff.chiffre3.Text = chiffre3d
                            aff.chiffre4.Text = chiffre1g
                        Else
                            aff.chiffre3.Text = chiffre1g
                            aff.chiffre4.Text = chiffre3d
                        End If
                        aff.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            aff.chiffre3.Text = chiffre3d
                            aff.chiffre4.Text = chiffre1g
                        Else
                            aff.chiffre3.Text = chiffre1g
                            aff.chiffre4.Text = chiffre3d
                        End If
                        aff.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            aff.chiffre3.Text = chiffre3d
                            aff.chiffre4.Text = chiffre1g
                        Else
                            aff.chiffre3.Text = chiffre1g
                            aff.chiffre4.Text = chiffre3d
                        End If
                        aff.signe2.Text = ":"
                    End If
                End If
                
                If trh3 = 1 Then
                    If operation = 1 Then
                        aff.chiffre5.Text = chiffre4h
                        aff.chiffre6.Text = chiffre1b
                        aff.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            aff.chiffre5.Text = chiffre4h
                            aff.chiffre6.Text = chiffre1b
                        Else
                            aff.chiffre5.Text = chiffre1b
                            aff.chiffre6.Text = chiffre4h
                        End If
                        aff.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            aff.chiffre5.Text = chiffre4h
                            aff.chiffre6.Text = chiffre1b
                        Else
                            aff.chiffre5.Text = chiffre1b
                            aff.chiffre6.Text = chiffre4h
                        End If
                        aff.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            aff.chiffre5.Text = chiffre4h
                            aff.chiffre6.Text = chiffre1b
                        Else
                            aff.chiffre5.Text = chiffre1b
                            aff.chiffre6.Text = chiffre4h
                        End If
                        aff.signe3.Text = ":"
                    End If
                End If
                
                
                If trd3 = 0 Then
                    aff.chiffre3.Text = "/"
                    aff.chiffre4.Text = "/"
                    aff.resultat2.Text = "/"
                    aff.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    aff.chiffre5.Text = "/"
                    aff.chiffre6.Text = "/"
                    aff.resultat3.Text = "/"
                    aff.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    aff.total.Text = "/"
                    aff.total.Enabled = False
                End If
                
                If chiffremultiple = 1 Then
                    aff.m1.Text = nombrechiffre & " x"
                    aff.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        aff.m3.Text = nombrechiffre & " x"
                        aff.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        aff.m5.Text = nombrechiffre & " x"
                        aff.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A success in any stage counts as one placed piece, and the new count is shown in
        ' compteur. Every rejection path exits earlier with Exit Sub, so rejections never reach
        ' this counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found, the piece returns to triangle22_2's position. It was not disabled
        ' during this call, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_5.Top = triangle22_2.Top
            triangle22_5.Left = triangle22_2.Left
        End If
    End Sub
End Class
