' Keeps the game's shared state as public module fields, with helpers that act on it and the clock
' handlers of the jeua4 board. lireINI and ecrireINI read and write keys in an INI file beside the
' executable through the Windows profile-string calls. main shows a splash form for three seconds,
' then runs REGLAGES as the main form. After each turn, remplirsocle finds the empty stand slot on
' a board panel, draws an unused piece number into the next myvalue field and moves that piece's
' six tiles onto the slot; resultats copies the final names, points and times into p's labels. The
' four Timer handlers each advance one elapsed-time clock kept in these module fields and show it
' as hours:minutes:seconds.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO
Module Module2

    ''' <summary>
    ''' Raw counters for the four clocks, one group of seconds, minutes and hours for each jeua4
    ''' timer handler. They live in the module so they keep their values between ticks.
    ''' </summary>
    Public valtimer As Integer = 0
    Public timerminute As Integer = 0
    Public timerheure As Integer = 0
    Public valtimer2 As Integer = 0
    Public timerminute2 As Integer = 0
    Public timerheure2 As Integer = 0
    Public valtimer3 As Integer = 0
    Public timerminute3 As Integer = 0
    Public timerheure3 As Integer = 0
    Public valtimer4 As Integer = 0
    Public timerminute4 As Integer = 0
    Public timerheure4 As Integer = 0

    ''' <summary>
    ''' ChangeExtension replaces the program's extension, so "jeu.exe" gives
    ''' "jeu.configalvatra.ini" in the same folder.
    ''' </summary>
    Private fichier As String = Path.ChangeExtension(Application.ExecutablePath, "configalvatra.ini")

    ''' <summary>
    ''' Returns the text that GetPrivateProfileString copied into a 32768-character buffer for key
    ''' Variable under section [Entete] of fichier. A value written by ecrireINI with the same
    ''' section and key reads back here.
    ''' </summary>
    Public Function lireINI(ByVal Entete As String, ByVal Variable As String) As String
        Dim lCourant As Integer
        Dim lenreg As New StringBuilder(32768)
        Dim Defaut As String
        Try
            lCourant = GetPrivateProfileString(Entete, Variable, Defaut, lenreg, 32768, fichier)
            lireINI = lenreg.ToString
        Catch
            lireINI = Defaut 'On renvoie la valeur par défaut en cas d'erreur
        End Try
    End Function 'méthode lireini
    ''' <summary>
    ''' Writes valeur under [entete] variable in the same fichier that lireINI reads, so settings
    ''' persist between runs.
    ''' </summary>
    Public Function ecrireINI(ByVal entete As String, ByVal variable As String, ByVal valeur As String)
        WritePrivateProfileString(entete, variable, valeur, fichier)
    End Function 'méthode ecrireini


    ''' <summary>
    ''' The locals f and r hide the module fields of the same names. Application.Run makes REGLAGES
    ''' the main form and returns only when it closes.
    ''' </summary>
    Public Sub main()
        Dim f As New sortieseul
        Dim r As New REGLAGES
        f.Show()
        ' Lets the splash paint before Sleep blocks the UI thread for 3000 ms; without it the form
        ' would show unpainted.
        Application.DoEvents()
        System.Threading.Thread.Sleep(3000)
        f.Close()
        Application.Run(r)
    End Sub
    ''' <summary>
    ''' Each form field is created once, when the module is first used, and is shared by all code;
    ''' resultats writes into p's labels.
    ''' </summary>
    Public q As New calculseul
    Public p As New fin_partie
    Public l As New sortieseul
    Public r As New entreeseul
    Public jv As New entreea2
    Public jvr As New entreea3
    Public jvrb As New entreea4
    Public langue As Integer
    Public active, niveaux, valide, chiffremultiple, triangleaeffacer As Integer
    Public heure4 As String
    Public sec4 As String
    Public min4 As String
    Public heure3 As String
    Public sec3 As String
    Public min3 As String
    Public heure2 As String
    Public sec2 As String
    Public min2 As String
    Public seconde As String
    Public heure As String
    Public sec As String
    Public min As String
    Public t As Integer
    Public passe1 As Integer
    Public chiffres As Integer
    Public depart As Integer
    Public fin As Integer
    Public boucle As Integer
    Public niveau As Integer
    Public posx, posy, posx2, posy2, ok, ok1 As Integer
    Public libre, occuppe, occuppeg, occuppeh As Integer
    Public gdhb As Integer
    Public concat As String
    Public concat2 As String
    Public concat3 As String
    Public concat4 As String
    Public concat5 As String
    Public concat6 As String
    Public concat7 As String
    Public concat8 As String
    Public concat9 As String
    Public concat10 As String
    Public nbrtriangle, somme, total As Integer
    Public addition1, addition2, addition3, soustraction1, soustraction2, soustraction3, division1, division2, division3, multiplication1, multiplication2, multiplication3, c1, c2, c3, c4, c5, c6 As Integer
    Public ch4_444, ch5_555, ch6_666, ch1, ch1_1, ch2, ch3, ch4, ch4_4, ch5, ch5_5, ch5_55, ch6, ch7, ch8, ch9 As Integer
    Public could, coulg, coulb, coulh As Integer
    Public coul1, coul2, coul3, coul4, coul5, coul6, coul7, coul8, coul9 As Integer
    Public triangletr1 As String
    Public triangletr2 As String
    Public triangletr3 As String
    Public triangletr4 As String
    Public triangletr5 As String
    Public stopprogramme As Integer
    Public compteurnom As Integer
    Public choixdumode As Integer
    Public nom As String
    Public chiffre As String
    Public couleur1 As String
    Public triangle As String
    Public triangle2 As String
    Public triangle3 As String
    Public triangle4 As String
    ''' <summary>
    ''' i is also the loop counter of remplirsocle's placement loop, so a call leaves it at 7.
    ''' </summary>
    Public couleurfenetre, a, b, c, d, e, f, g, h, i, s, j, k, calcul, compteurtriangle, gauche, droite, haut As Integer
    Public scorenom1, scorepc1, scpc As Integer
    Public scnom, scnom2 As Integer
    Public score1, score2, score3, score4, commencement, mul As Integer
    Public trianglesocle As String
    Public triangleaposer As String
    Public defsigne, operation, trg1, trd1, trh1, trg2, trd2, trh2, trb2, trg3, trd3, trh3, retour, couleur, chiffred, chiffreg, chiffreh, chiffreb, chiffre1g, chiffre1d, chiffre1b, chiffre1h, chiffre2g, chiffre2d, chiffre2h, chiffre2b, chiffre3g, chiffre3d, chiffre3h, chiffre4g, chiffre4d, chiffre4h, chiffre4b As Integer
    Public boucle1, boucle2, boucle3, boucle4, boucle5, boucle6, souris As Integer
    Public triangletrouve, t1, t2, t3, t4, t5, t6, t7, t8, t9, t10, t11, t12, t13, t14, t15, t16, t17, t18, t19, t20, t21, t22, t23, t24, t25, t26, t27, t28, t29, t30, tr, tr1, tr2, tr3, tr4, tr5 As Control
    ''' <summary>
    ''' Scratch control references. remplirsocle overwrites ctrl and ctrl2 while scanning, so after
    ''' a call they hold the last controls it visited.
    ''' </summary>
    Public ctrl, ctrl2, ctrl3, ctrl4, ctrl5, ctrl6, ctrl7, ctrli, ctrl1_1, ctrl1_2, ctrl1_3, ctrl1_4, ctrl1_5, ctrl1_11, ctrl1_22, ctrl1_33, ctrl1_44, ctrl1_55 As Control
    Public triangleordi, trianglevisible, triangleapose As Control
    ''' <summary>
    ''' Piece numbers 1 to 61 drawn for a game. remplirsocle treats myvalue and myvalue3 onward as
    ''' earlier draws, in order, and stores turn n's draw in myvalue(n + 7).
    ''' </summary>
    Public myvalue, myvalue1, myvalue2, myvalue3, myvalue4, myvalue5, myvalue6, myvalue7, myvalue8, myvalue9, myvalue10, myvalue11, myvalue12, myvalue13, myvalue14, myvalue15, myvalue16, myvalue17, myvalue18, myvalue19, myvalue20, myvalue21, myvalue22, myvalue23, myvalue24, myvalue25, myvalue26, myvalue27, myvalue28, myvalue29, myvalue30, myvalue31, myvalue32, myvalue33, myvalue34, myvalue35, myvalue36, myvalue37, myvalue38, myvalue39, myvalue40, myvalue41, myvalue42, myvalue43, myvalue44, myvalue45, myvalue46, myvalue47, myvalue48, myvalue49, myvalue50, myvalue51, myvalue52, myvalue53, myvalue54, myvalue55, myvalue56, myvalue57, myvalue58, myvalue59, myvalue60, myvalue61, myvalue62 As Integer

    Public nombrechiffre As Single

    ''' <summary>
    ''' After a turn on jeua2, jeua3 or jeua4 (turns 1 to 55): fills the stand slot that the placed
    ''' tile left, in the board's Panel1, with a piece not dealt before, drawn as Load draws and kept
    ''' in myvalue8 to myvalue62.
    ''' </summary>
    Public Sub remplirsocle(ByVal Panel1 As Control)
        Dim place, tire, rangee As Integer

        ' The free slot is the one where no tile is both shown and movable: the placed tile is
        ' now disabled, and the other variants of its piece stay hidden on the slot. The slots
        ' are read from where Load laid the tiles, 5 px under the stand's top, since the form
        ' may be resized (maximized) after Load, and a tile the player left loose on the board
        ' (triangle7_2, triangle7_4) is shown and movable too; a slot's tiles may lie a pixel
        ' apart where scaling makes them 1 px wider or narrower.
        rangee = Panel1.Controls("socle1").Top + 5
        ' libre doubles as the found flag, and the outer test takes no new candidate once it is 1.
        ' Each enabled tile on the stand row is a candidate. The inner scan clears libre again if
        ' any visible, enabled control lies within 1 px of the candidate, including the candidate
        ' itself when it is shown. If no slot qualifies, libre ends at 0 and place keeps the Left
        ' of the last candidate, or 0 if there was none; the tiles are still moved there.
        libre = 0
        For Each ctrl In Panel1.Controls
            If libre = 0 And ctrl.Name Like "triangle*" And ctrl.Enabled And ctrl.Top = rangee Then
                place = ctrl.Left
                libre = 1
                For Each ctrl2 In Panel1.Controls
                    If ctrl2.Visible And ctrl2.Enabled And ctrl2.Top = rangee And Math.Abs(ctrl2.Left - place) <= 1 Then libre = 0
                Next
            End If
        Next

        ' Turn n draws myvalue(n + 7), redrawn until it differs from the compteurtriangle + 5
        ' numbers drawn before it in this game (myvalue, then myvalue3 onwards).
        Dim tires() As Integer = {
            myvalue, myvalue3, myvalue4, myvalue5, myvalue6, myvalue7, myvalue8, myvalue9, myvalue10,
            myvalue11, myvalue12, myvalue13, myvalue14, myvalue15, myvalue16, myvalue17, myvalue18,
            myvalue19, myvalue20, myvalue21, myvalue22, myvalue23, myvalue24, myvalue25, myvalue26,
            myvalue27, myvalue28, myvalue29, myvalue30, myvalue31, myvalue32, myvalue33, myvalue34,
            myvalue35, myvalue36, myvalue37, myvalue38, myvalue39, myvalue40, myvalue41, myvalue42,
            myvalue43, myvalue44, myvalue45, myvalue46, myvalue47, myvalue48, myvalue49, myvalue50,
            myvalue51, myvalue52, myvalue53, myvalue54, myvalue55, myvalue56, myvalue57, myvalue58,
            myvalue59, myvalue60, myvalue61}
        ' Randomize reseeds from the system timer. Int(61 * Rnd() + 1) gives 1 to 61 because Rnd
        ' stays below 1.
        Randomize()
        tire = Int((61 * Rnd()) + 1)
        ' Only the first compteurtriangle + 5 entries are searched. On turn 1 the count is 6,
        ' covering myvalue and myvalue3 to myvalue7. On turn 55 the count is 60, the whole array,
        ' so exactly one of the 61 numbers is left and the loop may retry many times. Above 55 the
        ' count passes the array's length and Array.IndexOf throws.
        Do While Array.IndexOf(tires, tire, 0, compteurtriangle + 5) >= 0
            tire = Int((61 * Rnd()) + 1)
        Loop
        ' tires holds copies of the Integer values, so the draw must be written back to its field.
        ' A compteurtriangle of 0 matches no case and stores nothing.
        Select Case compteurtriangle
            Case 1 : myvalue8 = tire
            Case 2 : myvalue9 = tire
            Case 3 : myvalue10 = tire
            Case 4 : myvalue11 = tire
            Case 5 : myvalue12 = tire
            Case 6 : myvalue13 = tire
            Case 7 : myvalue14 = tire
            Case 8 : myvalue15 = tire
            Case 9 : myvalue16 = tire
            Case 10 : myvalue17 = tire
            Case 11 : myvalue18 = tire
            Case 12 : myvalue19 = tire
            Case 13 : myvalue20 = tire
            Case 14 : myvalue21 = tire
            Case 15 : myvalue22 = tire
            Case 16 : myvalue23 = tire
            Case 17 : myvalue24 = tire
            Case 18 : myvalue25 = tire
            Case 19 : myvalue26 = tire
            Case 20 : myvalue27 = tire
            Case 21 : myvalue28 = tire
            Case 22 : myvalue29 = tire
            Case 23 : myvalue30 = tire
            Case 24 : myvalue31 = tire
            Case 25 : myvalue32 = tire
            Case 26 : myvalue33 = tire
            Case 27 : myvalue34 = tire
            Case 28 : myvalue35 = tire
            Case 29 : myvalue36 = tire
            Case 30 : myvalue37 = tire
            Case 31 : myvalue38 = tire
            Case 32 : myvalue39 = tire
            Case 33 : myvalue40 = tire
            Case 34 : myvalue41 = tire
            Case 35 : myvalue42 = tire
            Case 36 : myvalue43 = tire
            Case 37 : myvalue44 = tire
            Case 38 : myvalue45 = tire
            Case 39 : myvalue46 = tire
            Case 40 : myvalue47 = tire
            Case 41 : myvalue48 = tire
            Case 42 : myvalue49 = tire
            Case 43 : myvalue50 = tire
            Case 44 : myvalue51 = tire
            Case 45 : myvalue52 = tire
            Case 46 : myvalue53 = tire
            Case 47 : myvalue54 = tire
            Case 48 : myvalue55 = tire
            Case 49 : myvalue56 = tire
            Case 50 : myvalue57 = tire
            Case 51 : myvalue58 = tire
            Case 52 : myvalue59 = tire
            Case 53 : myvalue60 = tire
            Case 54 : myvalue61 = tire
            Case 55 : myvalue62 = tire
        End Select

        ' As in Load, the six variants go onto the slot and only _1 is shown, in front.
        For i = 1 To 6
            ' Each name is looked up across all of the panel's controls; a name with no match
            ' moves nothing. Variants _2 to _6 keep whatever visibility they had.
            concat = "triangle" & tire & "_" & i
            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat Then
                    ctrl.Top = rangee
                    ctrl.Left = place
                    If i = 1 Then
                        ctrl.Visible = True
                        ctrl.BringToFront()
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' At the end of a game: the shared fin_partie p gets each player's name, points and time,
    ''' one row a player; the rows and times that the game does not fill stay empty.
    ''' </summary>
    Public Sub resultats(ByVal noms() As String, ByVal points() As String, ByVal temps() As String)
        ' Index n of each input array fills row n. Arrays shorter than four leave the rest blank,
        ' and entries past four are ignored. For example, noms {"A", "B"} fills nom and nom2 and
        ' blanks nom3 and nom4. A null array throws at .Length.
        Dim lignes() As Label = {p.nom, p.nom2, p.nom3, p.nom4}
        Dim scores() As Label = {p.point, p.point2, p.point3, p.point4}
        Dim horloges() As Label = {p.temps1, p.temps2, p.temps3, p.temps4}
        For n As Integer = 0 To 3
            lignes(n).Text = If(n < noms.Length, noms(n), "")
            scores(n).Text = If(n < points.Length, points(n), "")
            horloges(n).Text = If(n < temps.Length, temps(n), "")
        Next
    End Sub
End Module
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each tick adds one second to valtimer. sec, min and heure are strings compared to numbers by
    ''' implicit conversion, and every test reads the value shown on the previous tick before it is
    ''' replaced.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        valtimer = valtimer + 1
        ' Hour rollover after 59:59. timerminute is set to -1 because the sec = 60 block below
        ' adds one on this same tick: valtimer goes from 59 to 60, sec becomes "60", timerminute
        ' goes from -1 to 0, and the display reads h:00:00.
        If min = 59 And sec = 59 Then
            timerheure = timerheure + 1
            timerminute = 00
            min = "00"
            timerminute = timerminute - 1
            heure = timerheure.ToString
        End If
        ' The test sees the previous second. After "08", valtimer 9 gives "09"; after "09",
        ' valtimer 10 gives "10". So only 1 to 9 are padded.
        If sec > 8 Then
            sec = valtimer.ToString
        Else
            sec = "0" + valtimer.ToString
        End If
        ' At 60 the second count restarts at 0 and the minute advances.
        If sec = 60 Then
            timerminute = timerminute + 1
            valtimer = 0
            sec = "0" + valtimer.ToString
        End If
        ' This also tests the previous minute. When the minute goes from 9 to 10, the old "09"
        ' passes the test and gives "010"; the next line reads that as 10 and rewrites it as "10".
        ' From 11 on, the previous value is above 9 and no padding is added.
        If min <= 9 Then
            min = "0" + timerminute.ToString
        Else
            min = timerminute.ToString
        End If
        If min = 10 Then min = timerminute.ToString
        ' heure changes only on an hour rollover, so until then it keeps whatever value it already
        ' held.
        timern1.Text = heure + ":" + min + ":" + sec
    End Sub
    ''' <summary>
    ''' Same logic as Timer1_Tick, using the fields ending in 2 and showing the result in timern2. A
    ''' change to one clock must be repeated in all four.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        valtimer2 = valtimer2 + 1
        If min2 = 59 And sec2 = 59 Then
            timerheure2 = timerheure2 + 1
            timerminute2 = 00
            min2 = "00"
            timerminute2 = timerminute2 - 1
            heure2 = timerheure2.ToString
        End If
        If sec2 > 8 Then
            sec2 = valtimer2.ToString
        Else
            sec2 = "0" + valtimer2.ToString
        End If
        If sec2 = 60 Then
            timerminute2 = timerminute2 + 1
            valtimer2 = 0
            sec2 = "0" + valtimer2.ToString
        End If
        If min2 <= 9 Then
            min2 = "0" + timerminute2.ToString
        Else
            min2 = timerminute2.ToString
        End If
        If min2 = 10 Then min2 = timerminute2.ToString
        timern2.Text = heure2 + ":" + min2 + ":" + sec2
    End Sub
    ''' <summary>
    ''' Same clock logic as Timer1_Tick, using the fields ending in 3 and showing the result in
    ''' timern3.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        valtimer3 = valtimer3 + 1
        If min3 = 59 And sec3 = 59 Then
            timerheure3 = timerheure3 + 1
            timerminute3 = 00
            min3 = "00"
            timerminute3 = timerminute3 - 1
            heure3 = timerheure3.ToString
        End If
        If sec3 > 8 Then
            sec3 = valtimer3.ToString
        Else
            sec3 = "0" + valtimer3.ToString
        End If
        If sec3 = 60 Then
            timerminute3 = timerminute3 + 1
            valtimer3 = 0
            sec3 = "0" + valtimer3.ToString
        End If
        If min3 <= 9 Then
            min3 = "0" + timerminute3.ToString
        Else
            min3 = timerminute3.ToString
        End If
        If min3 = 10 Then min3 = timerminute3.ToString
        timern3.Text = heure3 + ":" + min3 + ":" + sec3
    End Sub
    ''' <summary>
    ''' Same clock logic as Timer1_Tick, using the fields ending in 4 and showing the result in
    ''' timern4.
    ''' </summary>
    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        valtimer4 = valtimer4 + 1
        If min4 = 59 And sec4 = 59 Then
            timerheure4 = timerheure4 + 1
            timerminute4 = 00
            min4 = "00"
            timerminute4 = timerminute4 - 1
            heure4 = timerheure4.ToString
        End If
        If sec4 > 8 Then
            sec4 = valtimer4.ToString
        Else
            sec4 = "0" + valtimer4.ToString
        End If
        If sec4 = 60 Then
            timerminute4 = timerminute4 + 1
            valtimer4 = 0
            sec4 = "0" + valtimer4.ToString
        End If
        If min4 <= 9 Then
            min4 = "0" + timerminute4.ToString
        Else
            min4 = timerminute4.ToString
        End If
        If min4 = 10 Then min4 = timerminute4.ToString
        timern4.Text = heure4 + ":" + min4 + ":" + sec4
    End Sub
End Class
