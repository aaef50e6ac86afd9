' Handles the release of the mouse over one draggable piece, triangle35_3, on a form whose Panel1
' holds pieces named "triangle", a number, an underscore and a suffix. A right release swaps it
' for triangle35_4. Any other release tries to attach it next to or above an already placed piece,
' checks the colour codes of the touching sides and checks that no other piece sits on the same
' spot; a failed attempt sends it back to triangle35_2's position. Codes and numbers pass through
' shared fields: couleur1 into couleur_triangle and couleur out, chiffre into chiffrage and
' chiffreg, chiffred or chiffreh out. A successful attach opens a calculseul form with one to
' three exercises built from those numbers.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Three placements are tried in a fixed order, each only if the earlier ones attached nothing:
    ''' trg1 puts the piece 30 px right of an anchor, trg2 30 px left of one, trg3 53 px above one.
    ''' In each case the trd and trh flags with the same digit record extra neighbours, which add a
    ''' second and a third exercise row.
    ''' </summary>
    Private Sub triangle35_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_3.MouseUpEvent
        If e.button = 2 Then
            ' A right-button release hides triangle35_3 and brings triangle35_4 to the front. The
            ' rest of the handler does not run for triangle35_3. The integers 0 and 1 are converted
            ' to False and True.
            triangle35_3.Visible = 0
            triangle35_4.Visible = 1
            triangle35_4.BringToFront()
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown, but any value other than 2 still runs the attach
        ' logic below.
        If e.button = 1 Then
            '*************vrai quand la souris est cliquée****************
            _mouseDown = 0
        End If
        '************************ Initialisation ***********************************************
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The flags are not local to this handler, so they are cleared on every release to keep
        ' results from the previous drop out. The three constants are this piece's own side
        ' numbers. Each exercise row pairs one of them with the number read from a neighbour's
        ' facing side, e.g. chiffre1g (9) with the anchor's chiffre2d in the first row of the
        ' right-of-anchor case.
        chiffre1g = 9 : chiffre1d = 4 : chiffre1b = 3
        '*****************************************************************************************
        For a = 1 To 61
            ' The name loops cover suffixes 2, 4 and 6 only, so every anchor and neighbour is an
            ' even-suffixed piece; odd-suffixed pieces such as this one are tested only by the
            ' overlap scans. Each of the 183 names is compared with every control on Panel1.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. Only a placed piece whose
                        ' top is more than one triangle1_1 height above socle1's top can act as
                        ' anchor; the neighbour passes further down skip this height test.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d"; the length 12 is longer than any
                            ' suffix here, so the whole rest is kept. The final letter picks which
                            ' side of that piece is asked for.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur_triangle has to
                            ' leave in couleur the code for the side named by couleur1. It runs
                            ' for every placed anchor, whether or not the piece is close to it.
                            couleur_triangle()
                            ' The release must land within 10 px, on both axes, of the spot 30 px
                            ' right of the anchor. Example: anchor at Top 200, Left 100 and a
                            ' release at Top 205, Left 124 give differences 5 and -6, so the piece
                            ' is accepted and snapped to Top 200, Left 130.
                            If triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 _
                                And triangle35_3.Left - (ctrl.Left + 30) <= 10 And triangle35_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 4 passes every side test in this handler, while 1 passes
                                ' only a g lookup, 2 only a d lookup and 3 only an h lookup.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the same side string through chiffre, and
                                    ' its number is read back from chiffred right after the call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' tests below use exact equality, and disabling puts the piece
                                    ' in the placed state the scans look for. The loop keeps going
                                    ' after a snap, so later anchors are tested against the new
                                    ' position, and a wrong colour there still sends the piece
                                    ' back.
                                    triangle35_3.Top = ctrl.Top
                                    triangle35_3.Left = ctrl.Left + 30
                                    triangle35_3.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' A wrong colour inside the window returns the piece to
                                    ' triangle35_2's position and ends the handler, with no
                                    ' exercise form and no counter change.
                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*************************************************************************************************************************
        If trg1 = 1 Then
            ' Runs only after a snap, so the test can demand exact coordinates. It looks for a
            ' placed even-suffixed piece exactly 30 px right of this one and asks for that piece's
            ' g side.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the piece snapped at Top 200, Left 130, a placed
                                ' piece at Top 200, Left 160 matches, while one at Left 161 does
                                ' not.
                                If triangle35_3.Left + 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                    ' A match raises trd1 and keeps the number in chiffre3g for
                                    ' the second exercise row. A placed piece at that exact spot
                                    ' with any other code undoes the whole attach.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor rejection, this one sets Enabled back
                                        ' to 1, reversing the disable done at the snap so the
                                        ' piece can be moved again.
                                        triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '*************************************************************************************************************************
        If trg1 = 1 Then
            ' Looks for a placed piece exactly 53 px below this one at the same Left and asks for
            ' its h side; a match feeds chiffre4h and trh1 into the third row.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the piece snapped at Top 200, Left 130, a placed
                                ' piece at Top 253, Left 130 matches.
                                If triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap scan runs whether or not the piece attached, and it walks the odd suffixes
        ' 1, 3 and 5. Any other placed odd-suffixed piece at exactly the same Top and Left makes
        ' the drop invalid. It sits before the form code, so a drop it rejects does not open a
        ' calculseul.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' The name test keeps the piece from matching itself once the snap has
                            ' disabled it.
                            If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                ' Enabled is set to 1 both before and after the move, so the piece
                                ' leaves the placed state and goes back to triangle35_2's
                                ' position.
                                triangle35_3.Enabled = 1
                                triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                triangle35_3.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*************************************************************************************************************************
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each successful attach, and its
            ' fields are only written here. Timer2 and valide are set the same way in all three
            ' branches.
            Dim calcul2 As New calculseul : calcul2.Show()
            Timer2.Enabled = 1 : valide.Text = "1"
            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x", 4 ":". With any other value the
            ' first-row numbers and sign stay as calculseul created them.
            If operation = 1 Then
                ' For addition the anchor's number comes first and this piece's number second.
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the operand that compares greater first, e.g.
                ' chiffre2d 3 with chiffre1g 9 shows 9 then 3. Equal values take the Else branch,
                ' which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random: Rnd lies in [0, 1), so Int(2 * Rnd + 1) is 1 or
                ' 2, e.g. Rnd 0.7 gives Int(2.4) = 2 and this piece's number first. Randomize
                ' reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = ":"
            End If
            ' The second row exists only if a neighbour was found beside the piece. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d under the same sign and ordering
            ' rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = ":"
                End If
            End If
            '***********************************************************************
            If trh1 = 1 Then
                ' The third row pairs the lower neighbour's chiffre4h with this piece's chiffre1b,
                ' again under the same rules.
                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4h
                    calcul2.chiffre6.Text = chiffre1b
                    calcul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = ":"
                End If
            End If
            '***********************************************************************
            If trd1 = 0 Then : calcul2.chiffre3.Text = "/" : calcul2.chiffre4.Text = "/" : calcul2.resultat2.Text = "/" : calcul2.resultat2.Enabled = 0 : End If
            '-----------------------------3eme ligne---------------------------------
            If trh1 = 0 Then : calcul2.chiffre5.Text = "/" : calcul2.chiffre6.Text = "/" : calcul2.resultat3.Text = "/" : calcul2.resultat3.Enabled = 0 : End If
            ' Missing rows get "/" and disabled result boxes just above; the total box is disabled
            ' only when the first row is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then : calcul2.total.Text = "/" : calcul2.total.Enabled = 0 : End If
            '------------------------------------------------------------------------
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, the operand labels of each filled row get
                ' nombrechiffre followed by " x"; labels of rows shown as "/" are left untouched.
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then : calcul2.m3.Text = nombrechiffre & " x" : calcul2.m4.Text = nombrechiffre & " x" : End If
                If trh1 = 1 Then : calcul2.m5.Text = nombrechiffre & " x" : calcul2.m6.Text = nombrechiffre & " x" : End If
            End If
            '******************************************************************
        End If
        '-----------------------------------------------------------------------------------------------------------
        '                   gauche
        '-----------------------------------------------------------------------------------------------------------
        If trg1 = 0 Then
            ' Reached only when the right-of-anchor attempt snapped nothing, since any rejection
            ' there has already left the handler. The piece is now tried 30 px left of an anchor,
            ' asking for the anchor's g side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Mirror of the first window, with the target at ctrl.Left - 30.
                                ' Example: an anchor at Left 100 and a release at Left 75 give 75
                                ' - 70 = 5, inside the window, so the piece snaps to Left 70.
                                If triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 _
                                    And triangle35_3.Left - (ctrl.Left - 30) <= 10 And triangle35_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_3.Top = ctrl.Top
                                        triangle35_3.Left = ctrl.Left - 30
                                        triangle35_3.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not read in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 px left of this one and asks for its d side; a
            ' match gives chiffre3d and trd2 for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------------------------
            If trg2 = 1 Then
                ' Same below-neighbour test as in the first branch, 53 px down on the h side,
                ' writing the shared chiffre4h along with trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '-----------------------------------------------------------
            For h = 1 To 61
                ' The overlap scan is repeated because this branch's snap may have moved the piece
                ' since the earlier scan, which tested the release position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                    triangle35_3.Enabled = 1
                                    triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                    triangle35_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------------------------------------------
            If trg2 = 1 Then
                ' The rows mirror the first branch with the sides swapped: the anchor's chiffre2g
                ' pairs with this piece's chiffre1d in the first row.
                Dim calcul2g As New calculseul : calcul2g.Show()
                Timer2.Enabled = 1 : valide.Text = "1"
                If operation = 1 Then
                    calcul2g.chiffre1.Text = chiffre2g
                    calcul2g.chiffre2.Text = chiffre1d
                    calcul2g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If
                    calcul2g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If
                    calcul2g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If
                    calcul2g.signe1.Text = ":"
                End If
                '-----------------------------------------------------------------------------------
                If trd2 = 1 Then
                    ' Second row: the left neighbour's chiffre3d against this piece's chiffre1g.
                    If operation = 1 Then
                        calcul2g.chiffre3.Text = chiffre3d
                        calcul2g.chiffre4.Text = chiffre1g
                        calcul2g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = ":"
                    End If
                End If
                '-----------------------------------------------------------------------------------
                If trh2 = 1 Then
                    ' Third row: the lower neighbour's chiffre4h against chiffre1b, as in the
                    ' first branch.
                    If operation = 1 Then
                        calcul2g.chiffre5.Text = chiffre4h
                        calcul2g.chiffre6.Text = chiffre1b
                        calcul2g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = ":"
                    End If
                End If
                '-----------------------------------------------------------------------------------
                If trd2 = 0 Then : calcul2g.chiffre3.Text = "/" : calcul2g.chiffre4.Text = "/" : calcul2g.resultat2.Text = "/" : calcul2g.resultat2.Enabled = 0 : End If
                ' Same placeholder, total and label rules as in the first branch, driven by trd2
                ' and trh2.
                If trh2 = 0 Then : calcul2g.chiffre5.Text = "/" : calcul2g.chiffre6.Text = "/" : calcul2g.resultat3.Text = "/" : calcul2g.resultat3.Enabled = 0 : End If
                If trd2 = 0 And trh2 = 0 Then : calcul2g.total.Text = "/" : calcul2g.total.Enabled = 0 : End If
                If chiffremultiple = 1 Then
                    calcul2g.m1.Text = nombrechiffre & " x"
                    calcul2g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then : calcul2g.m3.Text = nombrechiffre & " x" : calcul2g.m4.Text = nombrechiffre & " x" : End If
                    If trh2 = 1 Then : calcul2g.m5.Text = nombrechiffre & " x" : calcul2g.m6.Text = nombrechiffre & " x" : End If
                End If
            End If
        End If
        '-----------------------------------------------------------------------------------------------------------
        '                   HAUT
        '-----------------------------------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Reached only when neither side attempt attached. The piece is now tried 53 px above
            ' an anchor, asking for the anchor's h side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' triangle35_3.Top - ctrl.Top + 53 is the gap from the spot 53 px
                                ' above the anchor. Example: an anchor at Top 300, Left 100 and a
                                ' piece at Top 245, Left 104 give -2 and 4, so it snaps to Top
                                ' 247, Left 100.
                                If triangle35_3.Top - ctrl.Top + 53 <= 10 And triangle35_3.Top - ctrl.Top + 53 >= -10 _
                                    And triangle35_3.Left - ctrl.Left <= 10 And triangle35_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle35_3.Top = ctrl.Top - 53
                                        triangle35_3.Left = ctrl.Left
                                        triangle35_3.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '------------------------------------------------------------------
            If trg3 = 1 Then
                ' Looks for a placed piece exactly 30 px left of this one, on its d side, feeding
                ' chiffre3d and trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '---------------------------------------------------------------------
            If trg3 = 1 Then
                ' Looks for a placed piece exactly 30 px right of this one, on its g side; a match
                ' stores chiffre3g and raises the same trd3 flag as the pass above.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_3.Left + 30 = ctrl3.Left And triangle35_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '******************************* HAUT ****************************************
            For h = 1 To 61
                ' Overlap scan again, at the position left by this branch's snap.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                    triangle35_3.Enabled = 1
                                    triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
                                    triangle35_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' The first row pairs the anchor's chiffre2h with this piece's chiffre1b, under
                ' the same sign and ordering rules as the other branches.
                Dim calcul2h As New calculseul : calcul2h.Show()
                Timer2.Enabled = 1 : valide.Text = "1"
                If operation = 1 Then
                    calcul2h.chiffre1.Text = chiffre2h
                    calcul2h.chiffre2.Text = chiffre1b
                    calcul2h.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2h.chiffre1.Text = chiffre2h
                        calcul2h.chiffre2.Text = chiffre1b
                    Else
                        calcul2h.chiffre1.Text = chiffre1b
                        calcul2h.chiffre2.Text = chiffre2h
                    End If
                    calcul2h.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul2h.chiffre1.Text = chiffre2h
                        calcul2h.chiffre2.Text = chiffre1b
                    Else
                        calcul2h.chiffre1.Text = chiffre1b
                        calcul2h.chiffre2.Text = chiffre2h
                    End If
                    calcul2h.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2h.chiffre1.Text = chiffre2h
                        calcul2h.chiffre2.Text = chiffre1b
                    Else
                        calcul2h.chiffre1.Text = chiffre1b
                        calcul2h.chiffre2.Text = chiffre2h
                    End If
                    calcul2h.signe1.Text = ":"
                End If
                '-----------------------------------------------------------------------------------
                If trd3 = 1 Then
                    ' Second row: chiffre3d against this piece's chiffre1g.
                    If operation = 1 Then
                        calcul2h.chiffre3.Text = chiffre3d
                        calcul2h.chiffre4.Text = chiffre1g
                        calcul2h.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2h.chiffre3.Text = chiffre3d
                            calcul2h.chiffre4.Text = chiffre1g
                        Else
                            calcul2h.chiffre3.Text = chiffre1g
                            calcul2h.chiffre4.Text = chiffre3d
                        End If
                        calcul2h.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul2h.chiffre3.Text = chiffre3d
                            calcul2h.chiffre4.Text = chiffre1g
                        Else
                            calcul2h.chiffre3.Text = chiffre1g
                            calcul2h.chiffre4.Text = chiffre3d
                        End If
                        calcul2h.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2h.chiffre3.Text = chiffre3d
                            calcul2h.chiffre4.Text = chiffre1g
                        Else
                            calcul2h.chiffre3.Text = chiffre1g
                            calcul2h.chiffre4.Text = chiffre3d
                        End If
                        calcul2h.signe2.Text = ":"
                    End If
                End If
                '*******************************************************************
                If trh3 = 1 Then
                    ' Third row: chiffre4h against chiffre1b, gated by trh3.
                    If operation = 1 Then
                        calcul2h.chiffre5.Text = chiffre4h
                        calcul2h.chiffre6.Text = chiffre1b
                        calcul2h.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2h.chiffre5.Text = chiffre4h
                            calcul2h.chiffre6.Text = chiffre1b
                        Else
                            calcul2h.chiffre5.Text = chiffre1b
                            calcul2h.chiffre6.Text = chiffre4h
                        End If
                        calcul2h.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul2h.chiffre5.Text = chiffre4h
                            calcul2h.chiffre6.Text = chiffre1b
                        Else
                            calcul2h.chiffre5.Text = chiffre1b
                            calcul2h.chiffre6.Text = chiffre4h
                        End If
                        calcul2h.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2h.chiffre5.Text = chiffre4h
                            calcul2h.chiffre6.Text = chiffre1b
                        Else
                            calcul2h.chiffre5.Text = chiffre1b
                            calcul2h.chiffre6.Text = chiffre4h
                        End If
                        calcul2h.signe3.Text = ":"
                    End If
                End If
                '*******************************************************************
                If trd3 = 0 Then : calcul2h.chiffre3.Text = "/" : calcul2h.chiffre4.Text = "/" : calcul2h.resultat2.Text = "/" : calcul2h.resultat2.Enabled = 0 : End If
                ' Same placeholder, total and label rules as in the other branches, driven by trd3
                ' and trh3.
                If trh3 = 0 Then : calcul2h.chiffre5.Text = "/" : calcul2h.chiffre6.Text = "/" : calcul2h.resultat3.Text = "/" : calcul2h.resultat3.Enabled = 0 : End If
                If trd3 = 0 And trh3 = 0 Then : calcul2h.total.Text = "/" : calcul2h.total.Enabled = 0 : End If
                If chiffremultiple = 1 Then
                    calcul2h.m1.Text = nombrechiffre & " x"
                    calcul2h.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then : calcul2h.m3.Text = nombrechiffre & " x" : calcul2h.m4.Text = nombrechiffre & " x" : End If
                    If trh3 = 1 Then : calcul2h.m5.Text = nombrechiffre & " x" : calcul2h.m6.Text = nombrechiffre & " x" : End If
                End If
            End If
        End If
        '---------------------------------------------------------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle += 1 : compteur.Text = compteurtriangle
        ' A trg flag is set only by a snap that passed every later check, so the single-line If
        ' just above, whose statements after Then all depend on that condition, advances
        ' compteurtriangle once per successful drop. With no flag set, nothing attached, and the
        ' piece goes back to triangle35_2's position with its Enabled state unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_3.Top = triangle35_2.Top : triangle35_3.Left = triangle35_2.Left
        End If

    End Sub
End Class
