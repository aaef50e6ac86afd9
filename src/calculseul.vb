''' <summary>
''' A math-game form where the player answers up to three rows of arithmetic, each built from a pair
''' of chiffre numbers and optionally scaled by m labels, plus the total of those answers. On load
''' it picks label texts from the shared langue value, confines the mouse to the form, shows the
''' turn number and rotates the background picture through the shared couleurfenetre value according
''' to choixdumode. While the player types, the three TextChanged handlers refill total and store
''' the running sum in the score variable of whoever owns the current turn. Button1 checks every row
''' against the operator in signe1; on a mismatch it shows the erreur overlay, and on success it
''' sets active to 1 and closes the form. Clicking the overlay focuses the first wrong box, and
''' quitter resets the shared clocks and opens a REGLAGES form.
''' </summary>
Public Class calculseul

    ''' <summary>
    ''' Win32 BlockInput from user32: a nonzero argument blocks keyboard and mouse input to
    ''' applications, zero unblocks it, and a nonzero return means the call succeeded.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="BlockInput", ExactSpelling:=True, _
    CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function BlockInput(ByVal fBlockIt As Integer) As Integer
    End Function

    ' Loads the picture file, stretches it to the given size and releases the loaded file.
    Private Shared Function ImageEtiree(ByVal fichier As String, ByVal largeur As Integer, ByVal hauteur As Integer) As Bitmap
        Using source As Image = Image.FromFile(fichier)
            ' The Bitmap constructor draws a resized copy that does not depend on source, so the
            ' returned picture stays valid after source is disposed at End Using.
            Return New Bitmap(source, largeur, hauteur)
        End Using
    End Function

    ''' <summary>
    ''' Win32 Sleep from kernel32 pauses the calling thread, which is the UI thread when called from
    ''' these handlers, for the given number of milliseconds.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="Sleep", ExactSpelling:=True, _
    CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
    Private Shared Sub Sleep(ByVal dwMilliseconds As Integer)
    End Sub


    ''' <summary>
    ''' Runs once per form instance, so the background rotation below advances by one step each time
    ''' a new calculseul is shown.
    ''' </summary>
    Public Sub calculseul_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Values 1 to 4 pick German, English, French or Italian texts; any other langue value
        ' leaves the texts set in the designer.
        If langue = 1 Then
            erreurcalcul.Text = "Berechnungsfehler wieder zu beginnen..."
            quitter.Text = "zu verlassen"

            Label1.Text = "Ergebnis 1 ="
            Label2.Text = "Ergebnis 2 ="
            Label6.Text = "Ergebnis 3 ="
            Label3.Text = "Ergebnissumme ="
        ElseIf langue = 2 Then
            erreurcalcul.Text = "Miscalculation, to start again..."
            quitter.Text = "to leave"

            Label1.Text = "result 1 ="
            Label2.Text = "result 2 ="
            Label6.Text = "result 3 ="
            Label3.Text = "summon results ="
        ElseIf langue = 3 Then
            erreurcalcul.Text = "Erreur de calcul, recommencer..."
            quitter.Text = "Quitter"

            Label1.Text = "résultat 1 ="
            Label2.Text = "résultat 2 ="
            Label6.Text = "résultat 3 ="
            Label3.Text = "somme résultats="
        ElseIf langue = 4 Then
            erreurcalcul.Text = "Errore di calcolo, ricominciare..."
            quitter.Text = "lasciare"

            Label1.Text = "risultato 1 ="
            Label2.Text = "risultato 2 ="
            Label6.Text = "risultato 3 ="
            Label3.Text = "somma risultati ="
        End If

        ' The overlay starts hidden; only Button1_Click makes it visible, and erreur_Click hides
        ' it again.
        erreur.Visible = False
        erreurcalcul.Visible = False
        resultat1.Select()
        ' RectangleToScreen converts the client area to screen coordinates, so the pointer cannot
        ' leave the form; quitter_Click sets Clip back to Nothing.
        Cursor.Clip = Me.RectangleToScreen(Me.ClientRectangle)
        ' Shows the 1-based turn number, for example compteurtriangle 4 gives "5"; the TextChanged
        ' handlers read this label back through Val to decide whose score to update.
        compteurtr2.Text = compteurtriangle + 1
        ' choixdumode sets the cycle length: modes 1 and 2 alternate two pictures, mode 3 rotates
        ' three and mode 4 rotates four, and couleurfenetre holds the next step between loads.
        If choixdumode = 1 Then
            If couleurfenetre = 1 Then
                ' Height and Width are the outer size of the form, borders included, so the
                ' picture is stretched to the whole window.
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                ' The picture names are relative paths, so they are looked up in the current
                ' working directory; a missing file makes Image.FromFile throw.
                Dim imgagrand1 As Bitmap = ImageEtiree("bonhommejt.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand1
                couleurfenetre = 0
            Else
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand2 As Bitmap = ImageEtiree("bonhommert.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand2
                couleurfenetre = 1
            End If
        ElseIf choixdumode = 2 Then
            ' Mode 2 alternates like mode 1 but uses the vt picture instead of rt, so starting
            ' from 0 the order is vt, jt, vt.
            If couleurfenetre = 1 Then
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand1 As Bitmap = ImageEtiree("bonhommejt.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand1
                couleurfenetre = 0
            Else
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand2 As Bitmap = ImageEtiree("bonhommevt.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand2
                couleurfenetre = 1
            End If
        ElseIf choixdumode = 3 Then
            ' Starting from 0 the mode 3 order is rt (set 1), jt (set 2), vt (set 0), then rt
            ' again.
            If couleurfenetre = 1 Then
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand1 As Bitmap = ImageEtiree("bonhommejt.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand1
                couleurfenetre = 2
            ElseIf couleurfenetre = 2 Then
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand2 As Bitmap = ImageEtiree("bonhommevt.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand2
                couleurfenetre = 0
            Else
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand1 As Bitmap = ImageEtiree("bonhommert.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand1
                couleurfenetre = 1
            End If
        ElseIf choixdumode = 4 Then
            ' Starting from 0 the mode 4 order is rt, jt, vt, b, and couleurfenetre steps 1, 2, 3,
            ' 0 in turn.
            If couleurfenetre = 1 Then
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand1 As Bitmap = ImageEtiree("bonhommejt.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand1
                couleurfenetre = 2
            ElseIf couleurfenetre = 2 Then
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand2 As Bitmap = ImageEtiree("bonhommevt.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand2
                couleurfenetre = 3
            ElseIf couleurfenetre = 3 Then
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand3 As Bitmap = ImageEtiree("bonhommeb.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand3
                couleurfenetre = 0
            Else
                Dim hauteur As Integer = Me.Height
                Dim largeur As Integer = Me.Width
                Dim imgagrand3 As Bitmap = ImageEtiree("bonhommert.gif", largeur, hauteur)
                Me.BackgroundImage = imgagrand3
                couleurfenetre = 1
            End If
        End If
    End Sub


    ''' <summary>
    ''' Picks the check by the operator in signe1; if signe1 holds none of "+", "x", ":" or "-", the
    ''' click does nothing. The rows are checked in order and the first wrong one stops the handler,
    ''' so later rows and the total are not tested.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click


        If signe1.Text = "+" Then

            ' When the row's first m label is empty the plain pair is used: chiffre1 "7" and
            ' chiffre2 "5" expect 12. Val returns 0 for empty or non-numeric text, so an empty
            ' answer only passes when 0 is expected.
            If m1.Text = "" Then
                If Val(resultat1.Text) <> Val(chiffre1.Text) + Val(chiffre2.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If
            ' With m1 "3" and m2 "2" the expected value is 7*3 + 5*2 = 31; if m2 is empty, Val
            ' makes its term 0.
            If m1.Text <> "" Then
                If Val(resultat1.Text) <> Val(chiffre1.Text) * Val(m1.Text) + Val(chiffre2.Text) * Val(m2.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If

            ' Row two uses the same rule, with m3 deciding whether m3 and m4 scale chiffre3 and
            ' chiffre4.
            If m3.Text = "" Then
                If Val(resultat2.Text) <> Val(chiffre3.Text) + Val(chiffre4.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If
            If m3.Text <> "" Then
                If Val(resultat2.Text) <> Val(chiffre3.Text) * Val(m3.Text) + Val(chiffre4.Text) * Val(m4.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If

            ' A row whose chiffre labels and answer box are all empty passes, because each Val
            ' gives 0 and 0 + 0 = 0.
            If m5.Text = "" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) + Val(chiffre6.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If
            If m5.Text <> "" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) * Val(m5.Text) + Val(chiffre6.Text) * Val(m6.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If

            ' The total is checked only when a second or third row is enabled; in a one-row puzzle
            ' the sum is not tested.
            If resultat2.Enabled = True Or resultat3.Enabled = True Then
                If Val(total.Text) <> Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    total.Select()
                    Exit Sub
                End If
            End If

            ' Sets the shared active flag to 1, the same value quitter_Click sets, then closes the
            ' form.
            active = 1
            Me.Close()
        End If


        If signe1.Text = "x" Then


            If m1.Text = "" Then
                If Val(resultat1.Text) <> Val(chiffre1.Text) * Val(chiffre2.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If
            If m1.Text <> "" Then
                ' The expected value is the product of both scaled operands: chiffre1 "4", m1 "2",
                ' chiffre2 "3" and m2 "5" give 8 * 15 = 120.
                If Val(resultat1.Text) <> Val(chiffre1.Text) * Val(m1.Text) * (Val(chiffre2.Text) * Val(m2.Text)) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If

            If m3.Text = "" Then
                If Val(resultat2.Text) <> Val(chiffre3.Text) * Val(chiffre4.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If
            If m3.Text <> "" Then
                If Val(resultat2.Text) <> Val(chiffre3.Text) * Val(m3.Text) * (Val(chiffre4.Text) * Val(m4.Text)) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If

            If m5.Text = "" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) * Val(chiffre6.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If
            If m5.Text <> "" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) * Val(m5.Text) * (Val(chiffre6.Text) * Val(m6.Text)) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If

            If resultat2.Enabled = True Or resultat3.Enabled = True Then
                If Val(total.Text) <> Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    total.Select()
                    Exit Sub
                End If
            End If

            active = 1
            Me.Close()
        End If


        ' Division expects the integer quotient from the \ operator, so the remainder is ignored:
        ' 17 and 5 expect 3. Each row is checked only when its first number is not zero.
        If signe1.Text = ":" Then

            If m1.Text = "" And Val(chiffre1.Text) <> "0" Then
                ' The Double values from Val are converted to Long before \ divides, so
                ' whole-number inputs simply truncate the quotient.
                If Val(resultat1.Text) <> Val(chiffre1.Text) \ Val(chiffre2.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If
            If m1.Text <> "" And Val(chiffre1.Text) <> "0" Then
                ' With m labels both operands are scaled first: (12*2) \ (5*1) = 24 \ 5 = 4.
                If Val(resultat1.Text) <> (Val(chiffre1.Text) * Val(m1.Text)) \ (Val(chiffre2.Text) * Val(m2.Text)) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If

            If m3.Text = "" And Val(chiffre3.Text) <> "0" Then
                If Val(resultat2.Text) <> Val(chiffre3.Text) \ Val(chiffre4.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If
            If m3.Text <> "" And Val(chiffre3.Text) <> "0" Then
                ' In VB, * binds tighter than \, so this reads as (chiffre3*m3) \ (chiffre4*m4),
                ' the same grouping as row one's explicit parentheses.
                If Val(resultat2.Text) <> Val(chiffre3.Text) * Val(m3.Text) \ (Val(chiffre4.Text) * Val(m4.Text)) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If

            If m5.Text = "" And Val(chiffre5.Text) <> "0" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) \ Val(chiffre6.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If
            If m5.Text <> "" And Val(chiffre5.Text) <> "0" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) * Val(m5.Text) \ (Val(chiffre6.Text) * Val(m6.Text)) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If

            If resultat2.Enabled = True Or resultat3.Enabled = True Then
                If Val(total.Text) <> Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    total.Select()
                    Exit Sub
                End If
            End If

            active = 1
            Me.Close()
        End If

        ' Subtraction can expect a negative answer: 3 - 8 expects -5, which Val parses from the
        ' text "-5".
        If signe1.Text = "-" Then


            If m1.Text = "" Then
                If Val(resultat1.Text) <> Val(chiffre1.Text) - Val(chiffre2.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If
            If m1.Text <> "" Then
                ' Scaled form: chiffre1 "6", m1 "2", chiffre2 "4" and m2 "3" give 12 - 12 = 0.
                If Val(resultat1.Text) <> Val(chiffre1.Text) * Val(m1.Text) - Val(chiffre2.Text) * Val(m2.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat1.Select()
                    Exit Sub
                End If
            End If

            If m3.Text = "" Then
                If Val(resultat2.Text) <> Val(chiffre3.Text) - Val(chiffre4.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If
            If m3.Text <> "" Then
                If Val(resultat2.Text) <> Val(chiffre3.Text) * Val(m3.Text) - Val(chiffre4.Text) * Val(m4.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat2.Select()
                    Exit Sub
                End If
            End If

            If m5.Text = "" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) - Val(chiffre6.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If
            If m5.Text <> "" Then
                If Val(resultat3.Text) <> Val(chiffre5.Text) * Val(m5.Text) - Val(chiffre6.Text) * Val(m6.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    resultat3.Select()
                    Exit Sub
                End If
            End If

            If resultat2.Enabled = True Or resultat3.Enabled = True Then
                If Val(total.Text) <> Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text) Then
                    erreur.Visible = True
                    erreurcalcul.Visible = True
                    total.Select()
                    Exit Sub
                End If
            End If

            active = 1
            Me.Close()
        End If


    End Sub

    ''' <summary>
    ''' Runs on every keystroke in resultat1, so the score variable always holds the latest sum of
    ''' the three answers. The loops test whether the turn number shown in compteurtr2 falls in each
    ''' player's sequence of turns.
    ''' </summary>
    Private Sub resultat1_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resultat1.TextChanged

        ' In modes 1 and 2, odd turns 1 to 61 update scorenom1 and even turns 0 to 60 update
        ' scorepc1: turn 7 goes to scorenom1. A turn above 61 matches neither loop, so only total
        ' changes.
        If choixdumode = 1 Or choixdumode = 2 Then
            i = 1

            ' i is not declared in this handler, so the loop overwrites its value; it ends at 63
            ' here.
            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    scorenom1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 2
            Loop

            j = 0

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    scorepc1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 2
            Loop
        ElseIf choixdumode = 3 Then
            ' In mode 3, turns 1, 4, ... 61 go to score1, turns 2, 5, ... 59 to score2 and turns
            ' 3, 6, ... 60 to score3: turn 8 is 2 + 3*2, so score2.
            i = 1
            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    score1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 3
            Loop

            j = 2

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    score2 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 3
            Loop
            h = 3

            Do Until h > 61

                If Val(compteurtr2.Text) = h Then
                    score3 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If
                h = h + 3
            Loop
        ElseIf choixdumode = 4 Then
            ' In mode 4 each loop steps by 4 from its start: turn 10 is 2 + 4*2, so score2, and
            ' turn 60 is 4 + 4*14, so score4.
            i = 1
            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    score1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 4
            Loop

            j = 2

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    score2 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 4
            Loop

            h = 3

            Do Until h > 61

                If Val(compteurtr2.Text) = h Then
                    score3 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                h = h + 4
            Loop

            a = 4

            Do Until a > 61

                If Val(compteurtr2.Text) = a Then
                    score4 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                a = a + 4
            Loop
        End If
        ' Writes the Double sum back as text, which raises total.TextChanged. Because total is
        ' refilled here, Button1's total check can only fail if the player edits total after the
        ' last answer change.
        total.Text = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)

    End Sub

    ''' <summary>
    ''' Mirrors resultat1's handler, so editing any answer box updates both the current player's
    ''' score and total.
    ''' </summary>
    Private Sub resultat2_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resultat2.TextChanged

        ' A turn number matches at most one sequence within a mode, so only one score variable
        ' changes on each keystroke.
        If choixdumode = 1 Or choixdumode = 2 Then
            i = 1

            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    scorenom1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 2
            Loop

            j = 0

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    scorepc1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 2
            Loop
        ElseIf choixdumode = 3 Then
            i = 1
            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    score1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 3
            Loop

            j = 2

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    score2 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 3
            Loop
            h = 3

            Do Until h > 61

                If Val(compteurtr2.Text) = h Then
                    score3 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If
                h = h + 3
            Loop
        ElseIf choixdumode = 4 Then
            i = 1
            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    score1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 4
            Loop

            j = 2

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    score2 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 4
            Loop

            h = 3

            Do Until h > 61

                If Val(compteurtr2.Text) = h Then
                    score3 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                h = h + 4
            Loop

            a = 4

            Do Until a > 61

                If Val(compteurtr2.Text) = a Then
                    score4 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                a = a + 4
            Loop
        End If

        total.Text = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)

    End Sub

    ''' <summary>
    ''' Same turn-to-score mapping as the other two answer handlers; resultat3 is included in every
    ''' sum even when its row is unused, where Val of empty text adds 0.
    ''' </summary>
    Private Sub resultat3_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resultat3.TextChanged


        ' Turns 0 and 61 are the ends of the two sequences: 0 goes to scorepc1 and 61 to
        ' scorenom1.
        If choixdumode = 1 Or choixdumode = 2 Then
            i = 1

            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    scorenom1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 2
            Loop

            j = 0

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    scorepc1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 2
            Loop
        ElseIf choixdumode = 3 Then
            i = 1
            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    score1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 3
            Loop

            j = 2

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    score2 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 3
            Loop
            h = 3

            Do Until h > 61

                If Val(compteurtr2.Text) = h Then
                    score3 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If
                h = h + 3
            Loop
        ElseIf choixdumode = 4 Then
            i = 1
            Do Until i > 61

                If Val(compteurtr2.Text) = i Then
                    score1 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                i = i + 4
            Loop

            j = 2

            Do Until j > 61

                If Val(compteurtr2.Text) = j Then
                    score2 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                j = j + 4
            Loop

            h = 3

            Do Until h > 61

                If Val(compteurtr2.Text) = h Then
                    score3 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                h = h + 4
            Loop

            a = 4

            Do Until a > 61

                If Val(compteurtr2.Text) = a Then
                    score4 = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)
                End If

                a = a + 4
            Loop
        End If
        ' Keeps total in step with the third box, just as the other two handlers do for theirs.
        total.Text = Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text)


    End Sub
    ''' <summary>
    ''' Abandons the game. It resets the global flags and each player's clock, then returns to a new
    ''' REGLAGES settings form.
    ''' </summary>
    Private Sub quitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quitter.Click

        ' Sets chiffremultiple to 0 and active and stopprogramme to 1.
        chiffremultiple = 0
        active = 1
        stopprogramme = 1

        ' Each of the four clocks is cleared the same way; sec is built as "0" plus "0", giving
        ' the two-digit text "00".
        valtimer = 0
        timerminute = 0
        heure = "0"
        sec = "0" + valtimer.ToString()
        valtimer2 = 0
        timerminute2 = 0
        heure2 = "0"
        sec2 = "0" + valtimer2.ToString()
        valtimer3 = 0
        timerminute3 = 0
        heure3 = "0"
        sec3 = "0" + valtimer3.ToString()
        valtimer4 = 0
        timerminute4 = 0
        heure4 = "0"
        sec4 = "0" + valtimer4.ToString()

        ' The form closes before the pointer is freed and the settings form is shown.
        Me.Close()
        ' Removes the confinement set in calculseul_Load so the pointer can reach the new form and
        ' other windows.
        Cursor.Clip = Nothing
        ' A new REGLAGES instance is created each time, so it starts from its own load state.
        Dim reg As New REGLAGES

        reg.Show() 'afficher la forme
    End Sub

    ' Returns the chiffre operand, scaled by its m label when the row's first m label (temoin)
    ' holds text, as Button1_Click does.
    Private Function Operande(ByVal chiffre As Control, ByVal m As Control, ByVal temoin As Control) As Double
        ' The row's first m label (temoin) decides scaling for both operands, as in Button1_Click:
        ' chiffre "6" with m "3" gives 18 when temoin has text, and 6 when temoin is empty.
        If temoin.Text = "" Then Return Val(chiffre.Text)
        Return Val(chiffre.Text) * Val(m.Text)
    End Function

    ''' <summary>
    ''' Hides the overlay, then focuses the first wrong box with its whole text selected, so typing
    ''' replaces the old answer. As in Button1_Click, operands use the m labels when present. For
    ''' division, the Enabled flag decides which rows are checked. If all rows match, focus goes to
    ''' total when the sum differs.
    ''' </summary>
    Private Sub erreur_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles erreur.Click
        ' The overlay is hidden first, so it disappears even when no box turns out to be wrong.
        erreur.Visible = False
        erreurcalcul.Visible = False

        If signe1.Text = "+" Then

            ' For "+", "x" and "-" all three rows are tested whether or not their boxes are
            ' enabled.
            If Val(resultat1.Text) <> Operande(chiffre1, m1, m1) + Operande(chiffre2, m2, m1) Then
                resultat1.Select()
                ' Selecting from 0 to the text length highlights the whole answer, so the next
                ' keystroke replaces it.
                resultat1.SelectionStart = 0
                resultat1.SelectionLength = resultat1.Text.Length
                Exit Sub
            End If
            If Val(resultat2.Text) <> Operande(chiffre3, m3, m3) + Operande(chiffre4, m4, m3) Then
                resultat2.Select()
                resultat2.SelectionStart = 0
                resultat2.SelectionLength = resultat2.Text.Length
                Exit Sub
            End If
            If Val(resultat3.Text) <> Operande(chiffre5, m5, m5) + Operande(chiffre6, m6, m5) Then
                resultat3.Select()
                resultat3.SelectionStart = 0
                resultat3.SelectionLength = resultat3.Text.Length
                Exit Sub
            End If
        End If

        If signe1.Text = "x" Then


            ' Both scaled operands are multiplied, which matches Button1_Click's check of
            ' chiffre*m times chiffre*m.
            If Val(resultat1.Text) <> Operande(chiffre1, m1, m1) * Operande(chiffre2, m2, m1) Then
                resultat1.Select()
                resultat1.SelectionStart = 0
                resultat1.SelectionLength = resultat1.Text.Length
                Exit Sub
            End If

            If Val(resultat2.Text) <> Operande(chiffre3, m3, m3) * Operande(chiffre4, m4, m3) Then
                resultat2.Select()
                resultat2.SelectionStart = 0
                resultat2.SelectionLength = resultat2.Text.Length
                Exit Sub
            End If

            If Val(resultat3.Text) <> Operande(chiffre5, m5, m5) * Operande(chiffre6, m6, m5) Then
                resultat3.Select()
                resultat3.SelectionStart = 0
                resultat3.SelectionLength = resultat3.Text.Length
                Exit Sub
            End If
        End If

        If signe1.Text = "-" Then

            ' The first scaled operand minus the second, for example 6*2 - 4*3 = 0.
            If Val(resultat1.Text) <> Operande(chiffre1, m1, m1) - Operande(chiffre2, m2, m1) Then
                resultat1.Select()
                resultat1.SelectionStart = 0
                resultat1.SelectionLength = resultat1.Text.Length
                Exit Sub
            End If
            If Val(resultat2.Text) <> Operande(chiffre3, m3, m3) - Operande(chiffre4, m4, m3) Then
                resultat2.Select()
                resultat2.SelectionStart = 0
                resultat2.SelectionLength = resultat2.Text.Length
                Exit Sub
            End If
            If Val(resultat3.Text) <> Operande(chiffre5, m5, m5) - Operande(chiffre6, m6, m5) Then
                resultat3.Select()
                resultat3.SelectionStart = 0
                resultat3.SelectionLength = resultat3.Text.Length
                Exit Sub
            End If

        End If


        ' Here the Enabled flag of each box gates its row, unlike Button1_Click, which skips a row
        ' whose first number is zero. The Double results from Operande are converted to Long
        ' before \ divides.
        If signe1.Text = ":" Then

            If resultat1.Enabled = True Then
                If Val(resultat1.Text) <> Operande(chiffre1, m1, m1) \ Operande(chiffre2, m2, m1) Then
                    resultat1.Select()
                    resultat1.SelectionStart = 0
                    resultat1.SelectionLength = resultat1.Text.Length
                    Exit Sub
                End If
            End If
            If resultat2.Enabled = True Then
                If Val(resultat2.Text) <> Operande(chiffre3, m3, m3) \ Operande(chiffre4, m4, m3) Then
                    resultat2.Select()
                    resultat2.SelectionStart = 0
                    resultat2.SelectionLength = resultat2.Text.Length
                    Exit Sub
                End If
            End If
            If resultat3.Enabled = True Then
                If Val(resultat3.Text) <> Operande(chiffre5, m5, m5) \ Operande(chiffre6, m6, m5) Then
                    resultat3.Select()
                    resultat3.SelectionStart = 0
                    resultat3.SelectionLength = resultat3.Text.Length
                    Exit Sub
                End If
            End If
        End If

        ' Reached only when no row returned early, including when signe1 holds none of the four
        ' operators; the sum is compared even for a one-row puzzle.
        If Val(total.Text) <> Val(resultat1.Text) + Val(resultat2.Text) + Val(resultat3.Text) Then
            total.Select()
            total.SelectionStart = 0
            total.SelectionLength = total.Text.Length
        End If

    End Sub

    ''' <summary>
    ''' Clicking the message label does nothing; only a click on erreur hides the overlay and moves
    ''' focus.
    ''' </summary>
    Private Sub erreurcalcul_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles erreurcalcul.Click

    End Sub

    ''' <summary>
    ''' Raised each time an answer handler rewrites total; with no body, that write has no further
    ''' effect here.
    ''' </summary>
    Private Sub total_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles total.TextChanged

    End Sub
End Class
