' Three independent stopwatches, each driven by its own timer, show elapsed time as
' hours:minutes:seconds in a label. Every tick adds one to a seconds counter, rolls it into
' minutes at 60 and minutes into hours after 59:59, and keeps zero-padded text fields that are
' compared with numbers through implicit conversion.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' faire le timing
        valtimer += 1

        ' At 59:59 the minute counter is set to -1 so that the seconds rollover later in this same
        ' tick brings it back to 0, giving h:00:00.
        If min = 59 And sec = 59 Then
            timerheure += 1
            timerminute = 0
            min = "00"
            timerminute -= 1
            heure = timerheure.ToString
        End If

        ' Padding depends on the previous seconds text, which is one below valtimer: at "08" the
        ' counter becomes 9 and gets "09", and at "09" it becomes "10" unpadded.
        If sec > 8 Then
            sec = valtimer.ToString
        Else
            sec = "0" & valtimer.ToString
        End If
        ' On the 60th tick the minute advances and the seconds restart at "00".
        If sec = 60 Then
            timerminute += 1
            valtimer = 0
            sec = "0" & valtimer.ToString
        End If
        ' This tests the previous minute text, so moving from "09" to minute 10 first yields
        ' "010".
        If min <= 9 Then
            min = "0" & timerminute.ToString
        Else
            min = timerminute.ToString
        End If
        ' "010" compares equal to 10, so this rewrites it as "10".
        If min = 10 Then min = timerminute.ToString()
        timern1.Text = heure & ":" & min & ":" & sec

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        valtimer2 += 1

        ' Same rollover logic as Timer1_Tick, on the second stopwatch's own fields.
        If min2 = 59 And sec2 = 59 Then
            timerheure2 += 1
            timerminute2 = 0
            min2 = "00"
            timerminute2 -= 1
            heure2 = timerheure2.ToString
        End If

        If sec2 > 8 Then
            sec2 = valtimer2.ToString
        Else
            sec2 = "0" & valtimer2.ToString
        End If
        If sec2 = 60 Then
            timerminute2 += 1
            valtimer2 = 0
            sec2 = "0" & valtimer2.ToString
        End If
        If min2 <= 9 Then
            min2 = "0" & timerminute2.ToString
        Else
            min2 = timerminute2.ToString
        End If
        If min2 = 10 Then min2 = timerminute2.ToString()
        timern2.Text = heure2 & ":" & min2 & ":" & sec2

    End Sub

    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        valtimer3 += 1

        If min3 = 59 And sec3 = 59 Then
            timerheure3 += 1
            timerminute3 = 0
            min3 = "00"
            timerminute3 -= 1
            heure3 = timerheure3.ToString
        End If

        If sec3 > 8 Then
            sec3 = valtimer3.ToString
        Else
            sec3 = "0" & valtimer3.ToString
        End If
        If sec3 = 60 Then
            timerminute3 += 1
            valtimer3 = 0
            sec3 = "0" & valtimer3.ToString
        End If
        If min3 <= 9 Then
            min3 = "0" & timerminute3.ToString
        Else
            min3 = timerminute3.ToString
        End If
        If min3 = 10 Then min3 = timerminute3.ToString()
        timern3.Text = heure3 & ":" & min3 & ":" & sec3

    End Sub

    Private Sub nomscoreIII_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class
