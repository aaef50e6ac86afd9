' Handles the release of the draggable piece triangle52_5 on Panel1. It tries to snap the piece
' against a piece already placed there and, when the touching edges are accepted, opens a
' calculseul form with up to three arithmetic exercises built from the numbers on those edges.
' Three placements are tried in order: right of an anchor, left of it, then above it. Each later
' attempt runs only when the earlier ones found no anchor. Any rejected edge moves the piece back
' onto triangle52_2's position and leaves at once. Class fields (the trg/trd/trh flags and the
' chiffre and couleur values) carry state between this handler, couleur_triangle and chiffrage.
Option Explicit On
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over the piece. A right release swaps the piece's visibility
    ''' and does nothing else; any other release goes through the placement logic below.
    ''' </summary>
    Private Sub triangle52_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_5.MouseUpEvent
        ' Button 2 is the right button. The piece is hidden and triangle52_6 is shown and raised
        ' in its place, and the handler leaves before any flag or position is touched.
        If e.button = 2 Then
            triangle52_5.Visible = False
            triangle52_6.Visible = True
            triangle52_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button, and its release ends the drag kept in _mouseDown. The
        ' placement checks below also run for a release with neither 1 nor 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are class fields, so all nine are cleared on each release. Leftover 1s from
        ' an earlier drop would otherwise fill exercise lines or skip placement attempts. trg1,
        ' trg2 and trg3 mark the anchor used (piece right of, left of, or above it), and trd* and
        ' trh* mark extra side and lower neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Numbers on this piece's own edges, each paired later with the touching neighbour edge.
        ' chiffre1g (4) meets a piece on the left, chiffre1d (6) a piece on the right, and
        ' chiffre1b (2) a piece below.
        chiffre1g = 4
        chiffre1d = 6
        chiffre1b = 2

        'VERIF HAUT GAUCHE VALIDE
        For a = 1 To 61
            ' Candidate anchors are named triangle1_2 to triangle61_6, using only even second
            ' numbers, which gives 183 names. For each name the whole Panel1 control list is
            ' scanned for a match.
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (disabled) can be anchors. Their Top must also be
                        ' less than socle1.Top minus one triangle height, so pieces lying lower
                        ' are ignored.
                        If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, and
                            ' length 12 reaches past the end: "triangle12_4" gives "coul12_4d".
                            ' couleur1 is set before couleur_triangle() is called, and couleur is
                            ' read after the call.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' The drop counts when the piece lies within 10 pixels, either way, of
                            ' the slot right of the anchor (same Top, Left + 30). An anchor at Top
                            ' 100, Left 200 gives the slot (100, 230). A drop at (105, 236)
                            ' differs by 5 and 6 and matches; a drop at Left 245 differs by 15 and
                            ' does not.
                            If Not (triangle52_5.Top - ctrl.Top > 10) And Not (triangle52_5.Top - ctrl.Top < -10) And Not (triangle52_5.Left - (ctrl.Left + 30) > 10) And Not (triangle52_5.Left - (ctrl.Left + 30) < -10) Then
                                ' Only couleur 3 or 4 is accepted on the anchor's right edge. Any
                                ' other value sends the piece back and ends the handler, even if
                                ' further anchors were still unscanned.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre names the same edge before chiffrage() is called.
                                    ' chiffred is copied into chiffre2d at once so the value stays
                                    ' available for the form built below.
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates because the neighbour tests
                                    ' below compare positions with =. Disabling the piece gives it
                                    ' the same placed state that the anchor search looks for.
                                    triangle52_5.Top = ctrl.Top
                                    triangle52_5.Left = ctrl.Left + 30
                                    triangle52_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection puts the piece where triangle52_2 sits and exits
                                    ' before the counter and form code run.
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor on the left, look for a second placed piece right of the snapped piece.
        ' The test uses exact positions with no tolerance, and there is no height filter here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' The neighbour's "g" edge is the one touching this piece's right
                                ' edge.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                ' For example, a piece snapped at (100, 230) matches only a
                                ' disabled piece at exactly (100, 260).
                                If (triangle52_5.Left + 30 = ctrl2.Left) And (triangle52_5.Top = ctrl2.Top) Then
                                    ' A "g" edge accepts couleur 1 or 4, mirroring the 3 or 4
                                    ' required on "d" edges.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so this
                                        ' rejection must re-enable it as well as move it back.
                                        ' Otherwise it would stay locked at triangle52_2's
                                        ' position.
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check: a placed piece exactly 53 pixels lower with the same Left. Its "h" edge
        ' accepts any couleur from 1 to 4, and any other value rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                ' For example, a piece at (100, 230) matches a disabled piece at
                                ' (153, 230).
                                If (triangle52_5.Top + 53 = ctrl3.Top) And (triangle52_5.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard. Names with an odd second number (1, 3 or 5) are checked for a disabled
        ' piece at exactly this piece's position; a hit means the slot is taken, so the piece is
        ' re-enabled and sent back. This runs even when no anchor matched. The name test excludes
        ' triangle52_5 itself, which has suffix 5 and sits disabled at this very spot after a
        ' snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If (triangle52_5.Top = ctrl4.Top) And (triangle52_5.Left = ctrl4.Left) And Not ctrl4.Name = "triangle52_5" Then
                                triangle52_5.Enabled = True
                                triangle52_5.Top = triangle52_2.Top
                                triangle52_5.Left = triangle52_2.Left
                                triangle52_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, shown with the signs "+", "-", "x" and ":". Any other value leaves this
            ' line's numbers and sign untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. With chiffre2d = 7 the line reads 7 -
                ' 4; with chiffre2d = 3 it reads 4 - 3. On a tie the Else branch runs, and the
                ' order makes no difference.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns at least 0 and less than 1, so Int(2 * Rnd() + 1) yields 1 or 2 with
                ' about equal chance. That picks a random order for the factors. Randomize reseeds
                ' the generator from the system timer first.
                Randomize()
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

                ' Division uses the same larger-first order. For example, chiffre2d = 8 gives 8 :
                ' 4.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 2 with subtraction reads 6 - 2, because chiffre1d
                    ' is larger.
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
            ' Lines without a neighbour show "/" and have their result box disabled.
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
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each shown number's m label gets nombrechiffre & " x". m1
            ' and m2 are always set; m3 to m6 are set only for filled lines.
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

        ' Second attempt, reached only when no anchor matched on the left. The piece is tried in
        ' the slot left of an anchor (Left - 30), scanning the same names and height filter.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's "g" edge touches this piece, so couleur 1 or 4
                                ' is required.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, centred on (anchor Top, anchor Left - 30).
                                ' An anchor at (100, 200) gives the slot (100, 170). A drop at
                                ' (95, 178) differs by -5 and 8 and matches.
                                If Not triangle52_5.Top - ctrl.Top > 10 And Not triangle52_5.Top - ctrl.Top < -10 And Not triangle52_5.Left - (ctrl.Left - 30) > 10 And Not triangle52_5.Left - (ctrl.Left - 30) < -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_5.Top = ctrl.Top
                                        triangle52_5.Left = ctrl.Left - 30
                                        ' gauche is set to 1 only in this branch, and this handler
                                        ' never clears it.
                                        triangle52_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The extra side neighbour is now looked for on the far side, at exactly Left - 30.
            ' Its "d" edge must have couleur 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle52_5.Left - 30 = ctrl2.Left) And (triangle52_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower neighbour check matches the first attempt: exactly 53 pixels lower, same
            ' Left, any couleur from 1 to 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()
                                    If (triangle52_5.Top + 53 = ctrl3.Top) And (triangle52_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap guard runs again at the position this attempt chose.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If (triangle52_5.Top = ctrl4.Top) And (triangle52_5.Left = ctrl4.Left) And Not ctrl4.Name = "triangle52_5" Then
                                    triangle52_5.Enabled = True
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form lines for a left-of-anchor placement: the anchor's chiffre2g with chiffre1d
            ' (6), the left neighbour's chiffre3d with chiffre1g (4), and the lower neighbour's
            ' chiffre4h with chiffre1b (2).
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ' Missing lines get the same "/" and disabled boxes as in the first attempt.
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

        ' Third attempt, reached only when neither side anchor matched. The piece is tried on top
        ' of an anchor, in the slot 53 pixels above it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "h" edge touches this piece's bottom, and any
                                ' couleur from 1 to 4 is accepted.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()
                                ' The window is centred on (anchor Top - 53, anchor Left). An
                                ' anchor at (300, 200) gives the slot (247, 200). A drop at (252,
                                ' 193) differs by 5 and -7 and matches.
                                If Not triangle52_5.Top - (ctrl.Top - 53) > 10 And Not triangle52_5.Top - (ctrl.Top - 53) < -10 And Not triangle52_5.Left - ctrl.Left > 10 And Not triangle52_5.Left - ctrl.Left < -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap again sets exact coordinates for the = tests
                                        ' that follow, and disables the piece.
                                        triangle52_5.Top = ctrl.Top - 53
                                        triangle52_5.Left = ctrl.Left
                                        triangle52_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of a piece placed on top: first one at exactly Left - 30, whose "d"
            ' edge needs couleur 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle52_5.Left - 30 = ctrl2.Left) And (triangle52_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then one at exactly Left + 30, whose "g" edge needs couleur 1 or 4. A match on
            ' either side sets trd3; this side stores its number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If (triangle52_5.Left + 30 = ctrl3.Left) And (triangle52_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard runs once more at the top slot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If (triangle52_5.Top = ctrl4.Top) And (triangle52_5.Left = ctrl4.Left) And Not ctrl4.Name = "triangle52_5" Then
                                    triangle52_5.Enabled = True
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2h
                    calculseul1.chiffre2.Text = chiffre1b
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 1 gives 2 - 1, and chiffre2h = 5 gives 5 - 2.
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ' As in the other attempts, lines that stay 0 are shown as "/" and their boxes are
                ' disabled.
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

        ' The placed-piece counter rises by one for each accepted snap. Rejected drops exit
        ' earlier and never reach it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor matched in any attempt, so the piece goes back onto triangle52_2's position.
        ' Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_5.Top = triangle52_2.Top
            triangle52_5.Left = triangle52_2.Left
        End If
    End Sub

End Class
