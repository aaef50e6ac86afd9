' Turns a key string into one of four colour numbers for the jeua3 form, using a literal table
' written as one If test per key instead of any arithmetic. Data enters only through couleur1 and
' leaves only through couleur, so a caller sets couleur1, calls couleur_triangle, then reads
' couleur before anything else writes it. The table has two halves that mirror each other: one
' keyed by digits 2, 4 and 6 with letters g, d and h, the other by digits 1, 3 and 5 with letters
' g, d and b. Within each half, numbers 1 to 61 fall into runs that share one colour pattern.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps the key held in couleur1 to a colour number and stores it in couleur; nothing is
    ''' returned, and couleur only ever receives 1, 2, 3 or 4 here. A key is "coul", a number from 1
    ''' to 61, an underscore, one digit and one letter. The block before the 'carrés' comment uses
    ''' digits 2, 4 and 6 with letters g, d and h. The block after it uses digits 1, 3 and 5 with
    ''' letters g, d and b, so no key appears in both blocks. Each If stands alone, with no ElseIf,
    ''' so every test runs on each call, even after a match. No key is listed twice, so at most one
    ''' assignment takes effect and the order of the lines does not change the result. If a key were
    ''' listed twice, the later line would win without any warning. A couleur1 that matches no key
    ''' leaves couleur holding whatever it held before the call, so couleur is not reset to a
    ''' neutral value here. The = test follows the Option Compare setting in effect; under Binary,
    ''' the default, case and every character must match exactly.
    ''' </summary>
    Public Sub couleur_triangle()

        ' In this block, the three lines for one digit give g, d and h three different colours, so
        ' one key prefix never puts the same colour on two letters. For 1, digit 2 gives g=1, d=2,
        ' h=3; digit 4 gives g=2, d=3, h=1; digit 6 gives g=3, d=1, h=2.
        If couleur1 = "coul1_2g" Then couleur = 1
        ' The test compares the whole of couleur1 with the whole literal, so "coul1_2d" and
        ' "coul11_2d" never match each other even though one begins like the other. Nothing is
        ' trimmed or reformatted first. A key with a leading zero such as "coul01_2d", or with a
        ' trailing space, matches no line in either block, and couleur keeps its old value.
        If couleur1 = "coul1_2d" Then couleur = 2
        ' Letter h occurs only with digits 2, 4 and 6, and letter b only with digits 1, 3 and 5 in
        ' the second block. A mixed key such as "coul1_1h" or "coul1_2b" therefore matches
        ' nothing, and the call leaves couleur unchanged, just as it does for any other unknown
        ' key.
        If couleur1 = "coul1_2h" Then couleur = 3

        ' Digit 4 is digit 2 moved one step. Its g takes digit 2's d value, its d takes digit 2's
        ' h value, and its h takes digit 2's g value. For 1, that turns (1, 2, 3) for g, d, h into
        ' (2, 3, 1). A change to one digit's three lines has to be carried to the other two
        ' digits, or this cycle breaks.
        If couleur1 = "coul1_4g" Then couleur = 2
        ' Tracing couleur1 = "coul1_4d": the tests run from the top, and only this one is true, so
        ' couleur becomes 3. Every later test in both blocks still runs and fails, because no
        ' other line holds the same literal, so couleur is 3 when the Sub returns. A call costs
        ' the same for every key, since all tests run whether or not a match was found.
        If couleur1 = "coul1_4d" Then couleur = 3
        ' Read by letter instead of by digit, number 1 gives g the values 1, 2, 3 for digits 2, 4,
        ' 6. It gives d the values 2, 3, 1 and h the values 3, 1, 2. So a fixed letter also takes
        ' each colour once across the three digits, and the nine lines of number 1 form a three by
        ' three grid in which no row and no column repeats a colour.
        If couleur1 = "coul1_4h" Then couleur = 1

        ' Digit 6 applies the same step to digit 4, which gives (3, 1, 2) for 1. One more step
        ' would bring back digit 2, so the three digits hold each turn of the cycle exactly once.
        If couleur1 = "coul1_6g" Then couleur = 3
        ' This line has a partner in the second block. Digit 6 here pairs with digit 5 there, with
        ' h and g swapped and d kept: coul1_6h is 2 and coul1_5g is 2, coul1_6d is 1 and coul1_5d
        ' is 1, coul1_6g is 3 and coul1_5b is 3. In the same way, digit 4 pairs with digit 3 and
        ' digit 2 with digit 1.
        If couleur1 = "coul1_6d" Then couleur = 1
        ' With this line, digit 6 of number 1 is complete, and the grid for number 1 uses only the
        ' colours 1, 2 and 3. Changing this value alone to 1 would repeat a colour within the
        ' digit 6 lines, and changing it to 4 would bring in a colour found nowhere else for
        ' number 1.
        If couleur1 = "coul1_6h" Then couleur = 2


        ' Numbers 2, 3 and 4 repeat the values of 1 line for line. Each number still has its own
        ' lines, so a change to one number leaves the others as they are.
        If couleur1 = "coul2_2g" Then couleur = 1
        ' Numbers 2, 3 and 4 give exactly the values of 1, so couleur does not reveal which of
        ' these four numbers the key held; only the digit and the letter matter within this run.
        ' For example, "coul2_2d", "coul3_2d" and "coul4_2d" all set couleur to 2, the same as
        ' "coul1_2d".
        If couleur1 = "coul2_2d" Then couleur = 2
        If couleur1 = "coul2_2h" Then couleur = 3

        ' Digit 4 of number 2 gives (2, 3, 1) for g, d, h, as digit 4 of number 1 does, so the
        ' one-step move from digit 2 holds here too. Its partner lines, with odd digit 3, sit in
        ' the second block under the '2' label.
        If couleur1 = "coul2_4g" Then couleur = 2
        If couleur1 = "coul2_4d" Then couleur = 3
        If couleur1 = "coul2_4h" Then couleur = 1

        If couleur1 = "coul2_6g" Then couleur = 3
        If couleur1 = "coul2_6d" Then couleur = 1
        If couleur1 = "coul2_6h" Then couleur = 2


        ' Adding a further number would take nine lines here, three digits times three letters. It
        ' would also take nine matching lines in the second block, where each h value here becomes
        ' the g value there, each g value becomes the b value, and d stays. Without that second
        ' set, keys with odd digits for the new number match nothing, and couleur keeps whatever
        ' an earlier call left in it.
        If couleur1 = "coul3_2g" Then couleur = 1
        If couleur1 = "coul3_2d" Then couleur = 2
        If couleur1 = "coul3_2h" Then couleur = 3

        ' coul3_4g gives 2, which is the d value of digit 2 of number 3. The one-step move of this
        ' block always carries digit 2's d into digit 4's g.
        If couleur1 = "coul3_4g" Then couleur = 2
        If couleur1 = "coul3_4d" Then couleur = 3
        If couleur1 = "coul3_4h" Then couleur = 1

        If couleur1 = "coul3_6g" Then couleur = 3
        If couleur1 = "coul3_6d" Then couleur = 1
        If couleur1 = "coul3_6h" Then couleur = 2


        ' Number 4 closes the run that starts at 1. Number 5 does not continue this pattern, so a
        ' key with the same digit and letter can give a different colour on either side of this
        ' boundary.
        If couleur1 = "coul4_2g" Then couleur = 1
        If couleur1 = "coul4_2d" Then couleur = 2
        If couleur1 = "coul4_2h" Then couleur = 3

        If couleur1 = "coul4_4g" Then couleur = 2
        If couleur1 = "coul4_4d" Then couleur = 3
        If couleur1 = "coul4_4h" Then couleur = 1

        If couleur1 = "coul4_6g" Then couleur = 3
        If couleur1 = "coul4_6d" Then couleur = 1
        If couleur1 = "coul4_6h" Then couleur = 2


        ' From 5 to 10, digit 2 reads g=1, d=3, h=2, which is the order of 1 to 4 with the d and h
        ' values swapped. This order is not one of the three turns of (1, 2, 3). As a result, no
        ' digit of 5 gives the same g, d, h values as any digit of 1 to 4: 5 gives (1, 3, 2), (3,
        ' 2, 1) and (2, 1, 3), while 1 gives (1, 2, 3), (2, 3, 1) and (3, 1, 2).
        If couleur1 = "coul5_2g" Then couleur = 1
        ' This is the first place where the runs differ: "coul1_2d" sets couleur to 2, but
        ' "coul5_2d" sets it to 3. Between the two runs only d and h of digit 2 change, while g
        ' stays 1.
        If couleur1 = "coul5_2d" Then couleur = 3
        If couleur1 = "coul5_2h" Then couleur = 2

        ' Digit 4 of number 5 follows from digit 2 by the same one-step move as number 1. g takes
        ' digit 2's d value 3, d takes its h value 2, and h takes its g value 1, giving (3, 2, 1).
        ' The cycle rule still holds here; only the starting order differs.
        If couleur1 = "coul5_4g" Then couleur = 3
        If couleur1 = "coul5_4d" Then couleur = 2
        If couleur1 = "coul5_4h" Then couleur = 1

        ' Digit 6 gives (2, 1, 3), one more step on from (3, 2, 1). Read down the d lines, number
        ' 5 gives 3, 2 and 1 for digits 2, 4 and 6, so here too each letter takes every colour
        ' once across the three digits.
        If couleur1 = "coul5_6g" Then couleur = 2
        If couleur1 = "coul5_6d" Then couleur = 1
        If couleur1 = "coul5_6h" Then couleur = 3


        ' Numbers 6 to 10 repeat the nine values of 5 exactly, so these numbers also cannot be
        ' told apart by the colour they produce. No code is shared between them, so a change meant
        ' for one number of this run has to be made in that number's own lines only.
        If couleur1 = "coul6_2g" Then couleur = 1
        If couleur1 = "coul6_2d" Then couleur = 3
        If couleur1 = "coul6_2h" Then couleur = 2

        If couleur1 = "coul6_4g" Then couleur = 3
        If couleur1 = "coul6_4d" Then couleur = 2
        If couleur1 = "coul6_4h" Then couleur = 1

        If couleur1 = "coul6_6g" Then couleur = 2
        If couleur1 = "coul6_6d" Then couleur = 1
        If couleur1 = "coul6_6h" Then couleur = 3


        If couleur1 = "coul7_2g" Then couleur = 1
        If couleur1 = "coul7_2d" Then couleur = 3
        If couleur1 = "coul7_2h" Then couleur = 2

        If couleur1 = "coul7_4g" Then couleur = 3
        If couleur1 = "coul7_4d" Then couleur = 2
        If couleur1 = "coul7_4h" Then couleur = 1

        If couleur1 = "coul7_6g" Then couleur = 2
        If couleur1 = "coul7_6d" Then couleur = 1
        If couleur1 = "coul7_6h" Then couleur = 3


        ' For number 8, digit 2 gives 1 on g, the same g value as in the run of 1 to 4. For digit
        ' 2 and letter g, every number up to 10 gives 1, and the first two runs differ only in d
        ' and h.
        If couleur1 = "coul8_2g" Then couleur = 1
        If couleur1 = "coul8_2d" Then couleur = 3
        If couleur1 = "coul8_2h" Then couleur = 2

        If couleur1 = "coul8_4g" Then couleur = 3
        If couleur1 = "coul8_4d" Then couleur = 2
        If couleur1 = "coul8_4h" Then couleur = 1

        If couleur1 = "coul8_6g" Then couleur = 2
        If couleur1 = "coul8_6d" Then couleur = 1
        If couleur1 = "coul8_6h" Then couleur = 3


        ' Number 9 matches number 5 line for line: "coul9_4d" gives 2, just as "coul5_4d" does.
        If couleur1 = "coul9_2g" Then couleur = 1
        If couleur1 = "coul9_2d" Then couleur = 3
        If couleur1 = "coul9_2h" Then couleur = 2

        If couleur1 = "coul9_4g" Then couleur = 3
        If couleur1 = "coul9_4d" Then couleur = 2
        If couleur1 = "coul9_4h" Then couleur = 1

        If couleur1 = "coul9_6g" Then couleur = 2
        If couleur1 = "coul9_6d" Then couleur = 1
        If couleur1 = "coul9_6h" Then couleur = 3


        ' Number 10 is the first with two digits in the key, which makes the key one character
        ' longer. Since the test compares whole strings, "coul10_2g" and "coul1_2g" are distinct
        ' keys, although they differ only by the 0.
        If couleur1 = "coul10_2g" Then couleur = 1
        If couleur1 = "coul10_2d" Then couleur = 3
        If couleur1 = "coul10_2h" Then couleur = 2

        If couleur1 = "coul10_4g" Then couleur = 3
        If couleur1 = "coul10_4d" Then couleur = 2
        If couleur1 = "coul10_4h" Then couleur = 1

        If couleur1 = "coul10_6g" Then couleur = 2
        If couleur1 = "coul10_6d" Then couleur = 1
        If couleur1 = "coul10_6h" Then couleur = 3


        ' From 11 to 15, digit 2 reads (2, 3, 1). That is the cycle of 1 to 4 started one step
        ' later. So 11 under digit 2 equals 1 under digit 4, 11 under digit 4 equals 1 under digit
        ' 6, and 11 under digit 6 equals 1 under digit 2.
        If couleur1 = "coul11_2g" Then couleur = 2
        ' For number 11, digit 2 reads (2, 3, 1), which is number 5's (1, 3, 2) read backwards.
        ' The d value 3 of digit 2 is the same in both runs, while g and h trade places.
        ' "coul5_2g" gives 1 and "coul5_2h" gives 2, but "coul11_2g" gives 2 and "coul11_2h" gives
        ' 1.
        If couleur1 = "coul11_2d" Then couleur = 3
        If couleur1 = "coul11_2h" Then couleur = 1

        If couleur1 = "coul11_4g" Then couleur = 3
        If couleur1 = "coul11_4d" Then couleur = 1
        If couleur1 = "coul11_4h" Then couleur = 2

        If couleur1 = "coul11_6g" Then couleur = 1
        If couleur1 = "coul11_6d" Then couleur = 2
        If couleur1 = "coul11_6h" Then couleur = 3


        ' Number 12 repeats number 11 line for line, as do 13, 14 and 15. The same digit and
        ' letter can still give a different colour than in the run of 5 to 10. "coul12_4g" gives 3
        ' here, and "coul5_4g" also gives 3, but "coul12_4d" gives 1 where "coul5_4d" gives 2.
        If couleur1 = "coul12_2g" Then couleur = 2
        If couleur1 = "coul12_2d" Then couleur = 3
        If couleur1 = "coul12_2h" Then couleur = 1

        If couleur1 = "coul12_4g" Then couleur = 3
        If couleur1 = "coul12_4d" Then couleur = 1
        If couleur1 = "coul12_4h" Then couleur = 2

        If couleur1 = "coul12_6g" Then couleur = 1
        If couleur1 = "coul12_6d" Then couleur = 2
        If couleur1 = "coul12_6h" Then couleur = 3


        ' coul13_2g gives 2, so numbers 11 to 15 are the first whose digit 2 does not give 1 on g.
        If couleur1 = "coul13_2g" Then couleur = 2
        If couleur1 = "coul13_2d" Then couleur = 3
        If couleur1 = "coul13_2h" Then couleur = 1

        If couleur1 = "coul13_4g" Then couleur = 3
        If couleur1 = "coul13_4d" Then couleur = 1
        If couleur1 = "coul13_4h" Then couleur = 2

        If couleur1 = "coul13_6g" Then couleur = 1
        If couleur1 = "coul13_6d" Then couleur = 2
        If couleur1 = "coul13_6h" Then couleur = 3


        If couleur1 = "coul14_2g" Then couleur = 2
        If couleur1 = "coul14_2d" Then couleur = 3
        If couleur1 = "coul14_2h" Then couleur = 1

        If couleur1 = "coul14_4g" Then couleur = 3
        If couleur1 = "coul14_4d" Then couleur = 1
        If couleur1 = "coul14_4h" Then couleur = 2

        If couleur1 = "coul14_6g" Then couleur = 1
        If couleur1 = "coul14_6d" Then couleur = 2
        If couleur1 = "coul14_6h" Then couleur = 3


        ' Number 15 ends this run. From 16 on, the values go back to those of 5 to 10, so a key's
        ' colour does not grow with its number. The runs are 1 to 4, 5 to 10, 11 to 15, 16 to 32,
        ' 33 to 40, and then three runs of seven numbers each.
        If couleur1 = "coul15_2g" Then couleur = 2
        If couleur1 = "coul15_2d" Then couleur = 3
        If couleur1 = "coul15_2h" Then couleur = 1

        If couleur1 = "coul15_4g" Then couleur = 3
        If couleur1 = "coul15_4d" Then couleur = 1
        If couleur1 = "coul15_4h" Then couleur = 2

        If couleur1 = "coul15_6g" Then couleur = 1
        If couleur1 = "coul15_6d" Then couleur = 2
        If couleur1 = "coul15_6h" Then couleur = 3


        ' Numbers 16 to 32 carry exactly the values of 5 to 10, digit for digit and letter for
        ' letter.
        If couleur1 = "coul16_2g" Then couleur = 1
        ' Number 16 starts the longest run, seventeen numbers up to 32. Its digit 2 gives g=1,
        ' d=3, h=2 again, so "coul16_2d" sets couleur to 3, just as "coul5_2d" does.
        If couleur1 = "coul16_2d" Then couleur = 3
        If couleur1 = "coul16_2h" Then couleur = 2

        If couleur1 = "coul16_4g" Then couleur = 3
        If couleur1 = "coul16_4d" Then couleur = 2
        If couleur1 = "coul16_4h" Then couleur = 1

        If couleur1 = "coul16_6g" Then couleur = 2
        If couleur1 = "coul16_6d" Then couleur = 1
        If couleur1 = "coul16_6h" Then couleur = 3


        If couleur1 = "coul17_2g" Then couleur = 1
        If couleur1 = "coul17_2d" Then couleur = 3
        If couleur1 = "coul17_2h" Then couleur = 2

        If couleur1 = "coul17_4g" Then couleur = 3
        If couleur1 = "coul17_4d" Then couleur = 2
        If couleur1 = "coul17_4h" Then couleur = 1

        If couleur1 = "coul17_6g" Then couleur = 2
        If couleur1 = "coul17_6d" Then couleur = 1
        If couleur1 = "coul17_6h" Then couleur = 3


        If couleur1 = "coul18_2g" Then couleur = 1
        If couleur1 = "coul18_2d" Then couleur = 3
        If couleur1 = "coul18_2h" Then couleur = 2

        If couleur1 = "coul18_4g" Then couleur = 3
        If couleur1 = "coul18_4d" Then couleur = 2
        If couleur1 = "coul18_4h" Then couleur = 1

        If couleur1 = "coul18_6g" Then couleur = 2
        If couleur1 = "coul18_6d" Then couleur = 1
        If couleur1 = "coul18_6h" Then couleur = 3


        If couleur1 = "coul19_2g" Then couleur = 1
        If couleur1 = "coul19_2d" Then couleur = 3
        If couleur1 = "coul19_2h" Then couleur = 2

        If couleur1 = "coul19_4g" Then couleur = 3
        If couleur1 = "coul19_4d" Then couleur = 2
        If couleur1 = "coul19_4h" Then couleur = 1

        If couleur1 = "coul19_6g" Then couleur = 2
        If couleur1 = "coul19_6d" Then couleur = 1
        If couleur1 = "coul19_6h" Then couleur = 3


        ' Number 20 carries the same nine values. Each number of the run keeps its own copy, so an
        ' edit to one of these lines changes the result for that single number and leaves its
        ' neighbours as they are.
        If couleur1 = "coul20_2g" Then couleur = 1
        If couleur1 = "coul20_2d" Then couleur = 3
        If couleur1 = "coul20_2h" Then couleur = 2

        If couleur1 = "coul20_4g" Then couleur = 3
        If couleur1 = "coul20_4d" Then couleur = 2
        If couleur1 = "coul20_4h" Then couleur = 1

        If couleur1 = "coul20_6g" Then couleur = 2
        If couleur1 = "coul20_6d" Then couleur = 1
        If couleur1 = "coul20_6h" Then couleur = 3


        If couleur1 = "coul21_2g" Then couleur = 1
        If couleur1 = "coul21_2d" Then couleur = 3
        If couleur1 = "coul21_2h" Then couleur = 2

        If couleur1 = "coul21_4g" Then couleur = 3
        If couleur1 = "coul21_4d" Then couleur = 2
        If couleur1 = "coul21_4h" Then couleur = 1

        If couleur1 = "coul21_6g" Then couleur = 2
        If couleur1 = "coul21_6d" Then couleur = 1
        If couleur1 = "coul21_6h" Then couleur = 3


        If couleur1 = "coul22_2g" Then couleur = 1
        If couleur1 = "coul22_2d" Then couleur = 3
        If couleur1 = "coul22_2h" Then couleur = 2

        If couleur1 = "coul22_4g" Then couleur = 3
        If couleur1 = "coul22_4d" Then couleur = 2
        If couleur1 = "coul22_4h" Then couleur = 1

        If couleur1 = "coul22_6g" Then couleur = 2
        If couleur1 = "coul22_6d" Then couleur = 1
        If couleur1 = "coul22_6h" Then couleur = 3


        If couleur1 = "coul23_2g" Then couleur = 1
        If couleur1 = "coul23_2d" Then couleur = 3
        If couleur1 = "coul23_2h" Then couleur = 2

        If couleur1 = "coul23_4g" Then couleur = 3
        If couleur1 = "coul23_4d" Then couleur = 2
        If couleur1 = "coul23_4h" Then couleur = 1

        If couleur1 = "coul23_6g" Then couleur = 2
        If couleur1 = "coul23_6d" Then couleur = 1
        If couleur1 = "coul23_6h" Then couleur = 3


        If couleur1 = "coul24_2g" Then couleur = 1
        If couleur1 = "coul24_2d" Then couleur = 3
        If couleur1 = "coul24_2h" Then couleur = 2

        If couleur1 = "coul24_4g" Then couleur = 3
        If couleur1 = "coul24_4d" Then couleur = 2
        If couleur1 = "coul24_4h" Then couleur = 1

        If couleur1 = "coul24_6g" Then couleur = 2
        If couleur1 = "coul24_6d" Then couleur = 1
        If couleur1 = "coul24_6h" Then couleur = 3


        ' For number 25, "coul25_6h" sets couleur to 3, the same as "coul5_6h" and "coul16_6h".
        If couleur1 = "coul25_2g" Then couleur = 1
        If couleur1 = "coul25_2d" Then couleur = 3
        If couleur1 = "coul25_2h" Then couleur = 2

        If couleur1 = "coul25_4g" Then couleur = 3
        If couleur1 = "coul25_4d" Then couleur = 2
        If couleur1 = "coul25_4h" Then couleur = 1

        If couleur1 = "coul25_6g" Then couleur = 2
        If couleur1 = "coul25_6d" Then couleur = 1
        If couleur1 = "coul25_6h" Then couleur = 3


        If couleur1 = "coul26_2g" Then couleur = 1
        If couleur1 = "coul26_2d" Then couleur = 3
        If couleur1 = "coul26_2h" Then couleur = 2

        If couleur1 = "coul26_4g" Then couleur = 3
        If couleur1 = "coul26_4d" Then couleur = 2
        If couleur1 = "coul26_4h" Then couleur = 1

        If couleur1 = "coul26_6g" Then couleur = 2
        If couleur1 = "coul26_6d" Then couleur = 1
        If couleur1 = "coul26_6h" Then couleur = 3


        If couleur1 = "coul27_2g" Then couleur = 1
        If couleur1 = "coul27_2d" Then couleur = 3
        If couleur1 = "coul27_2h" Then couleur = 2

        If couleur1 = "coul27_4g" Then couleur = 3
        If couleur1 = "coul27_4d" Then couleur = 2
        If couleur1 = "coul27_4h" Then couleur = 1

        If couleur1 = "coul27_6g" Then couleur = 2
        If couleur1 = "coul27_6d" Then couleur = 1
        If couleur1 = "coul27_6h" Then couleur = 3


        If couleur1 = "coul28_2g" Then couleur = 1
        If couleur1 = "coul28_2d" Then couleur = 3
        If couleur1 = "coul28_2h" Then couleur = 2

        If couleur1 = "coul28_4g" Then couleur = 3
        If couleur1 = "coul28_4d" Then couleur = 2
        If couleur1 = "coul28_4h" Then couleur = 1

        If couleur1 = "coul28_6g" Then couleur = 2
        If couleur1 = "coul28_6d" Then couleur = 1
        If couleur1 = "coul28_6h" Then couleur = 3


        If couleur1 = "coul29_2g" Then couleur = 1
        If couleur1 = "coul29_2d" Then couleur = 3
        If couleur1 = "coul29_2h" Then couleur = 2

        If couleur1 = "coul29_4g" Then couleur = 3
        If couleur1 = "coul29_4d" Then couleur = 2
        If couleur1 = "coul29_4h" Then couleur = 1

        If couleur1 = "coul29_6g" Then couleur = 2
        If couleur1 = "coul29_6d" Then couleur = 1
        If couleur1 = "coul29_6h" Then couleur = 3


        If couleur1 = "coul30_2g" Then couleur = 1
        If couleur1 = "coul30_2d" Then couleur = 3
        If couleur1 = "coul30_2h" Then couleur = 2

        If couleur1 = "coul30_4g" Then couleur = 3
        If couleur1 = "coul30_4d" Then couleur = 2
        If couleur1 = "coul30_4h" Then couleur = 1

        If couleur1 = "coul30_6g" Then couleur = 2
        If couleur1 = "coul30_6d" Then couleur = 1
        If couleur1 = "coul30_6h" Then couleur = 3


        If couleur1 = "coul31_2g" Then couleur = 1
        If couleur1 = "coul31_2d" Then couleur = 3
        If couleur1 = "coul31_2h" Then couleur = 2

        If couleur1 = "coul31_4g" Then couleur = 3
        If couleur1 = "coul31_4d" Then couleur = 2
        If couleur1 = "coul31_4h" Then couleur = 1

        If couleur1 = "coul31_6g" Then couleur = 2
        If couleur1 = "coul31_6d" Then couleur = 1
        If couleur1 = "coul31_6h" Then couleur = 3


        ' Number 32 is the last one carrying the values of 5 to 10; number 33 switches to the
        ' values of 11 to 15. A key such as "coul32_4h" gives 1, while "coul33_4h" gives 2.
        If couleur1 = "coul32_2g" Then couleur = 1
        If couleur1 = "coul32_2d" Then couleur = 3
        If couleur1 = "coul32_2h" Then couleur = 2

        If couleur1 = "coul32_4g" Then couleur = 3
        If couleur1 = "coul32_4d" Then couleur = 2
        If couleur1 = "coul32_4h" Then couleur = 1

        If couleur1 = "coul32_6g" Then couleur = 2
        If couleur1 = "coul32_6d" Then couleur = 1
        If couleur1 = "coul32_6h" Then couleur = 3


        ' Numbers 33 to 40 carry exactly the values of 11 to 15, digit for digit and letter for
        ' letter.
        If couleur1 = "coul33_2g" Then couleur = 2
        ' Number 33 begins a run of eight numbers. Its digit 2 gives (2, 3, 1), so "coul33_2g"
        ' sets couleur to 2, as "coul11_2g" does.
        If couleur1 = "coul33_2d" Then couleur = 3
        If couleur1 = "coul33_2h" Then couleur = 1

        If couleur1 = "coul33_4g" Then couleur = 3
        If couleur1 = "coul33_4d" Then couleur = 1
        If couleur1 = "coul33_4h" Then couleur = 2

        If couleur1 = "coul33_6g" Then couleur = 1
        If couleur1 = "coul33_6d" Then couleur = 2
        If couleur1 = "coul33_6h" Then couleur = 3


        ' Number 34 repeats 33. The run of 33 to 40 and the run of 11 to 15 are written out
        ' separately, so an edit to number 12, for example, leaves number 34 as it was.
        If couleur1 = "coul34_2g" Then couleur = 2
        If couleur1 = "coul34_2d" Then couleur = 3
        If couleur1 = "coul34_2h" Then couleur = 1

        If couleur1 = "coul34_4g" Then couleur = 3
        If couleur1 = "coul34_4d" Then couleur = 1
        If couleur1 = "coul34_4h" Then couleur = 2

        If couleur1 = "coul34_6g" Then couleur = 1
        If couleur1 = "coul34_6d" Then couleur = 2
        If couleur1 = "coul34_6h" Then couleur = 3


        If couleur1 = "coul35_2g" Then couleur = 2
        If couleur1 = "coul35_2d" Then couleur = 3
        If couleur1 = "coul35_2h" Then couleur = 1

        If couleur1 = "coul35_4g" Then couleur = 3
        If couleur1 = "coul35_4d" Then couleur = 1
        If couleur1 = "coul35_4h" Then couleur = 2

        If couleur1 = "coul35_6g" Then couleur = 1
        If couleur1 = "coul35_6d" Then couleur = 2
        If couleur1 = "coul35_6h" Then couleur = 3


        If couleur1 = "coul36_2g" Then couleur = 2
        If couleur1 = "coul36_2d" Then couleur = 3
        If couleur1 = "coul36_2h" Then couleur = 1

        If couleur1 = "coul36_4g" Then couleur = 3
        If couleur1 = "coul36_4d" Then couleur = 1
        If couleur1 = "coul36_4h" Then couleur = 2

        If couleur1 = "coul36_6g" Then couleur = 1
        If couleur1 = "coul36_6d" Then couleur = 2
        If couleur1 = "coul36_6h" Then couleur = 3


        If couleur1 = "coul37_2g" Then couleur = 2
        If couleur1 = "coul37_2d" Then couleur = 3
        If couleur1 = "coul37_2h" Then couleur = 1

        If couleur1 = "coul37_4g" Then couleur = 3
        If couleur1 = "coul37_4d" Then couleur = 1
        If couleur1 = "coul37_4h" Then couleur = 2

        If couleur1 = "coul37_6g" Then couleur = 1
        If couleur1 = "coul37_6d" Then couleur = 2
        If couleur1 = "coul37_6h" Then couleur = 3


        If couleur1 = "coul38_2g" Then couleur = 2
        If couleur1 = "coul38_2d" Then couleur = 3
        If couleur1 = "coul38_2h" Then couleur = 1

        If couleur1 = "coul38_4g" Then couleur = 3
        If couleur1 = "coul38_4d" Then couleur = 1
        If couleur1 = "coul38_4h" Then couleur = 2

        If couleur1 = "coul38_6g" Then couleur = 1
        If couleur1 = "coul38_6d" Then couleur = 2
        If couleur1 = "coul38_6h" Then couleur = 3


        If couleur1 = "coul39_2g" Then couleur = 2
        If couleur1 = "coul39_2d" Then couleur = 3
        If couleur1 = "coul39_2h" Then couleur = 1

        If couleur1 = "coul39_4g" Then couleur = 3
        If couleur1 = "coul39_4d" Then couleur = 1
        If couleur1 = "coul39_4h" Then couleur = 2

        If couleur1 = "coul39_6g" Then couleur = 1
        If couleur1 = "coul39_6d" Then couleur = 2
        If couleur1 = "coul39_6h" Then couleur = 3


        ' Number 40 is the last number in this block whose colours come only from 1, 2 and 3. All
        ' numbers from 1 to 40 use exactly those three values, and colour 4 appears only for 41
        ' and above.
        If couleur1 = "coul40_2g" Then couleur = 2
        If couleur1 = "coul40_2d" Then couleur = 3
        If couleur1 = "coul40_2h" Then couleur = 1

        If couleur1 = "coul40_4g" Then couleur = 3
        If couleur1 = "coul40_4d" Then couleur = 1
        If couleur1 = "coul40_4h" Then couleur = 2

        If couleur1 = "coul40_6g" Then couleur = 1
        If couleur1 = "coul40_6d" Then couleur = 2
        If couleur1 = "coul40_6h" Then couleur = 3


        ' Colour 4 first appears here. Numbers 41 to 47 use only 1, 2 and 4, and colour 3 never
        ' appears for them in either block. Digit 2 reads (1, 2, 4), then the same one-step cycle
        ' applies: digit 4 gives (2, 4, 1) and digit 6 gives (4, 1, 2).
        If couleur1 = "coul41_2g" Then couleur = 1
        ' The run of 41 to 47 is the run of 1 to 4 with colour 3 renamed to 4 and nothing else
        ' changed. The position that gives 3 for number 1 gives 4 here, and every 1 and 2 stays
        ' where it was.
        If couleur1 = "coul41_2d" Then couleur = 2
        If couleur1 = "coul41_2h" Then couleur = 4

        If couleur1 = "coul41_4g" Then couleur = 2
        If couleur1 = "coul41_4d" Then couleur = 4
        If couleur1 = "coul41_4h" Then couleur = 1

        If couleur1 = "coul41_6g" Then couleur = 4
        If couleur1 = "coul41_6d" Then couleur = 1
        If couleur1 = "coul41_6h" Then couleur = 2


        ' Number 42 repeats 41: "coul42_2h" and "coul41_2h" both set couleur to 4, at the same
        ' line position that gives 3 for number 1.
        If couleur1 = "coul42_2g" Then couleur = 1
        If couleur1 = "coul42_2d" Then couleur = 2
        If couleur1 = "coul42_2h" Then couleur = 4

        If couleur1 = "coul42_4g" Then couleur = 2
        If couleur1 = "coul42_4d" Then couleur = 4
        If couleur1 = "coul42_4h" Then couleur = 1

        If couleur1 = "coul42_6g" Then couleur = 4
        If couleur1 = "coul42_6d" Then couleur = 1
        If couleur1 = "coul42_6h" Then couleur = 2


        If couleur1 = "coul43_2g" Then couleur = 1
        If couleur1 = "coul43_2d" Then couleur = 2
        If couleur1 = "coul43_2h" Then couleur = 4

        If couleur1 = "coul43_4g" Then couleur = 2
        If couleur1 = "coul43_4d" Then couleur = 4
        If couleur1 = "coul43_4h" Then couleur = 1

        If couleur1 = "coul43_6g" Then couleur = 4
        If couleur1 = "coul43_6d" Then couleur = 1
        If couleur1 = "coul43_6h" Then couleur = 2


        If couleur1 = "coul44_2g" Then couleur = 1
        If couleur1 = "coul44_2d" Then couleur = 2
        If couleur1 = "coul44_2h" Then couleur = 4

        If couleur1 = "coul44_4g" Then couleur = 2
        If couleur1 = "coul44_4d" Then couleur = 4
        If couleur1 = "coul44_4h" Then couleur = 1

        If couleur1 = "coul44_6g" Then couleur = 4
        If couleur1 = "coul44_6d" Then couleur = 1
        If couleur1 = "coul44_6h" Then couleur = 2


        ' coul45_2g gives 1. Digit 2 gives 1 on g for both 41 to 47 and 48 to 54, but 2 for 55 to
        ' 61.
        If couleur1 = "coul45_2g" Then couleur = 1
        If couleur1 = "coul45_2d" Then couleur = 2
        If couleur1 = "coul45_2h" Then couleur = 4

        If couleur1 = "coul45_4g" Then couleur = 2
        If couleur1 = "coul45_4d" Then couleur = 4
        If couleur1 = "coul45_4h" Then couleur = 1

        If couleur1 = "coul45_6g" Then couleur = 4
        If couleur1 = "coul45_6d" Then couleur = 1
        If couleur1 = "coul45_6h" Then couleur = 2


        If couleur1 = "coul46_2g" Then couleur = 1
        If couleur1 = "coul46_2d" Then couleur = 2
        If couleur1 = "coul46_2h" Then couleur = 4

        If couleur1 = "coul46_4g" Then couleur = 2
        If couleur1 = "coul46_4d" Then couleur = 4
        If couleur1 = "coul46_4h" Then couleur = 1

        If couleur1 = "coul46_6g" Then couleur = 4
        If couleur1 = "coul46_6d" Then couleur = 1
        If couleur1 = "coul46_6h" Then couleur = 2


        If couleur1 = "coul47_2g" Then couleur = 1
        If couleur1 = "coul47_2d" Then couleur = 2
        If couleur1 = "coul47_2h" Then couleur = 4

        ' Number 47 ends this run. Colour 3 is absent from it, so no key from 41 to 47 can make
        ' couleur 3.
        If couleur1 = "coul47_4g" Then couleur = 2
        If couleur1 = "coul47_4d" Then couleur = 4
        If couleur1 = "coul47_4h" Then couleur = 1

        If couleur1 = "coul47_6g" Then couleur = 4
        If couleur1 = "coul47_6d" Then couleur = 1
        If couleur1 = "coul47_6h" Then couleur = 2


        ' Numbers 48 to 54 use only 1, 3 and 4, and colour 2 never appears for them in either
        ' block. Digit 2 reads (1, 3, 4), digit 4 reads (3, 4, 1) and digit 6 reads (4, 1, 3).
        If couleur1 = "coul48_2g" Then couleur = 1
        ' The run of 48 to 54 is also the run of 1 to 4 with its colours renamed, this time 2 to 3
        ' and 3 to 4, while 1 stays 1. Digit 2 of number 1 is (1, 2, 3), which becomes (1, 3, 4)
        ' here, so "coul48_2d" gives 3 where "coul1_2d" gives 2.
        If couleur1 = "coul48_2d" Then couleur = 3
        If couleur1 = "coul48_2h" Then couleur = 4

        If couleur1 = "coul48_4g" Then couleur = 3
        If couleur1 = "coul48_4d" Then couleur = 4
        If couleur1 = "coul48_4h" Then couleur = 1

        If couleur1 = "coul48_6g" Then couleur = 4
        If couleur1 = "coul48_6d" Then couleur = 1
        If couleur1 = "coul48_6h" Then couleur = 3


        If couleur1 = "coul49_2g" Then couleur = 1
        If couleur1 = "coul49_2d" Then couleur = 3
        If couleur1 = "coul49_2h" Then couleur = 4

        If couleur1 = "coul49_4g" Then couleur = 3
        If couleur1 = "coul49_4d" Then couleur = 4
        If couleur1 = "coul49_4h" Then couleur = 1

        If couleur1 = "coul49_6g" Then couleur = 4
        If couleur1 = "coul49_6d" Then couleur = 1
        If couleur1 = "coul49_6h" Then couleur = 3


        If couleur1 = "coul50_2g" Then couleur = 1
        If couleur1 = "coul50_2d" Then couleur = 3
        If couleur1 = "coul50_2h" Then couleur = 4

        If couleur1 = "coul50_4g" Then couleur = 3
        If couleur1 = "coul50_4d" Then couleur = 4
        If couleur1 = "coul50_4h" Then couleur = 1

        If couleur1 = "coul50_6g" Then couleur = 4
        If couleur1 = "coul50_6d" Then couleur = 1
        If couleur1 = "coul50_6h" Then couleur = 3


        If couleur1 = "coul51_2g" Then couleur = 1
        If couleur1 = "coul51_2d" Then couleur = 3
        If couleur1 = "coul51_2h" Then couleur = 4

        If couleur1 = "coul51_4g" Then couleur = 3
        If couleur1 = "coul51_4d" Then couleur = 4
        If couleur1 = "coul51_4h" Then couleur = 1

        If couleur1 = "coul51_6g" Then couleur = 4
        If couleur1 = "coul51_6d" Then couleur = 1
        If couleur1 = "coul51_6h" Then couleur = 3


        If couleur1 = "coul52_2g" Then couleur = 1
        If couleur1 = "coul52_2d" Then couleur = 3
        If couleur1 = "coul52_2h" Then couleur = 4

        If couleur1 = "coul52_4g" Then couleur = 3
        If couleur1 = "coul52_4d" Then couleur = 4
        If couleur1 = "coul52_4h" Then couleur = 1

        If couleur1 = "coul52_6g" Then couleur = 4
        If couleur1 = "coul52_6d" Then couleur = 1
        If couleur1 = "coul52_6h" Then couleur = 3


        If couleur1 = "coul53_2g" Then couleur = 1
        If couleur1 = "coul53_2d" Then couleur = 3
        If couleur1 = "coul53_2h" Then couleur = 4

        If couleur1 = "coul53_4g" Then couleur = 3
        If couleur1 = "coul53_4d" Then couleur = 4
        If couleur1 = "coul53_4h" Then couleur = 1

        If couleur1 = "coul53_6g" Then couleur = 4
        If couleur1 = "coul53_6d" Then couleur = 1
        If couleur1 = "coul53_6h" Then couleur = 3


        If couleur1 = "coul54_2g" Then couleur = 1
        If couleur1 = "coul54_2d" Then couleur = 3
        If couleur1 = "coul54_2h" Then couleur = 4

        If couleur1 = "coul54_4g" Then couleur = 3
        If couleur1 = "coul54_4d" Then couleur = 4
        If couleur1 = "coul54_4h" Then couleur = 1

        ' Number 54 ends this run. Colour 2 is absent from it, so no key from 48 to 54 can make
        ' couleur 2.
        If couleur1 = "coul54_6g" Then couleur = 4
        If couleur1 = "coul54_6d" Then couleur = 1
        If couleur1 = "coul54_6h" Then couleur = 3


        ' Numbers 55 to 61 use only 2, 3 and 4, and colour 1 never appears for them in either
        ' block. Digit 2 reads (2, 3, 4), digit 4 reads (3, 4, 2) and digit 6 reads (4, 2, 3). No
        ' number above 61 is matched in this block.
        If couleur1 = "coul55_2g" Then couleur = 2
        ' The run of 55 to 61 is the run of 1 to 4 with every colour raised by one. (1, 2, 3)
        ' becomes (2, 3, 4), (2, 3, 1) becomes (3, 4, 2), and (3, 1, 2) becomes (4, 2, 3). So
        ' "coul55_2d" gives 3 where "coul1_2d" gives 2.
        If couleur1 = "coul55_2d" Then couleur = 3
        If couleur1 = "coul55_2h" Then couleur = 4

        If couleur1 = "coul55_4g" Then couleur = 3
        If couleur1 = "coul55_4d" Then couleur = 4
        If couleur1 = "coul55_4h" Then couleur = 2

        If couleur1 = "coul55_6g" Then couleur = 4
        If couleur1 = "coul55_6d" Then couleur = 2
        If couleur1 = "coul55_6h" Then couleur = 3


        If couleur1 = "coul56_2g" Then couleur = 2
        If couleur1 = "coul56_2d" Then couleur = 3
        If couleur1 = "coul56_2h" Then couleur = 4

        If couleur1 = "coul56_4g" Then couleur = 3
        If couleur1 = "coul56_4d" Then couleur = 4
        If couleur1 = "coul56_4h" Then couleur = 2

        If couleur1 = "coul56_6g" Then couleur = 4
        If couleur1 = "coul56_6d" Then couleur = 2
        If couleur1 = "coul56_6h" Then couleur = 3


        If couleur1 = "coul57_2g" Then couleur = 2
        If couleur1 = "coul57_2d" Then couleur = 3
        If couleur1 = "coul57_2h" Then couleur = 4

        If couleur1 = "coul57_4g" Then couleur = 3
        If couleur1 = "coul57_4d" Then couleur = 4
        If couleur1 = "coul57_4h" Then couleur = 2

        If couleur1 = "coul57_6g" Then couleur = 4
        If couleur1 = "coul57_6d" Then couleur = 2
        If couleur1 = "coul57_6h" Then couleur = 3


        If couleur1 = "coul58_2g" Then couleur = 2
        If couleur1 = "coul58_2d" Then couleur = 3
        If couleur1 = "coul58_2h" Then couleur = 4

        If couleur1 = "coul58_4g" Then couleur = 3
        If couleur1 = "coul58_4d" Then couleur = 4
        If couleur1 = "coul58_4h" Then couleur = 2

        If couleur1 = "coul58_6g" Then couleur = 4
        If couleur1 = "coul58_6d" Then couleur = 2
        If couleur1 = "coul58_6h" Then couleur = 3


        If couleur1 = "coul59_2g" Then couleur = 2
        ' coul59_2d gives 3, as coul5_2d does, though the two numbers belong to different runs.
        ' One equal line does not mean two runs agree on the others: "coul59_2h" gives 4, while
        ' "coul5_2h" gives 2.
        If couleur1 = "coul59_2d" Then couleur = 3
        If couleur1 = "coul59_2h" Then couleur = 4

        If couleur1 = "coul59_4g" Then couleur = 3
        If couleur1 = "coul59_4d" Then couleur = 4
        If couleur1 = "coul59_4h" Then couleur = 2

        If couleur1 = "coul59_6g" Then couleur = 4
        If couleur1 = "coul59_6d" Then couleur = 2
        If couleur1 = "coul59_6h" Then couleur = 3


        If couleur1 = "coul60_2g" Then couleur = 2
        If couleur1 = "coul60_2d" Then couleur = 3
        If couleur1 = "coul60_2h" Then couleur = 4

        If couleur1 = "coul60_4g" Then couleur = 3
        If couleur1 = "coul60_4d" Then couleur = 4
        If couleur1 = "coul60_4h" Then couleur = 2

        If couleur1 = "coul60_6g" Then couleur = 4
        If couleur1 = "coul60_6d" Then couleur = 2
        If couleur1 = "coul60_6h" Then couleur = 3


        If couleur1 = "coul61_2g" Then couleur = 2
        If couleur1 = "coul61_2d" Then couleur = 3
        If couleur1 = "coul61_2h" Then couleur = 4

        If couleur1 = "coul61_4g" Then couleur = 3
        If couleur1 = "coul61_4d" Then couleur = 4
        If couleur1 = "coul61_4h" Then couleur = 2

        ' These lines end the first block. coul61_6g gives 4, and its partner in the second block,
        ' coul61_5b, also gives 4, by the same h to g, g to b pairing as for number 1.
        If couleur1 = "coul61_6g" Then couleur = 4
        If couleur1 = "coul61_6d" Then couleur = 2
        If couleur1 = "coul61_6h" Then couleur = 3


        'carrés

        '1
        If couleur1 = "coul1_1g" Then couleur = 3
        ' Together with the g line just above, digit 1 of 1 reads g=3, d=2, b=1. That is digit 2
        ' of 1 in the first block, (1, 2, 3) for g, d, h, read backwards: the d value stays and
        ' the two outer values swap. The same relation holds for every number from 1 to 61. A
        ' change to a number's colours therefore needs matching edits in both blocks.
        If couleur1 = "coul1_1d" Then couleur = 2
        ' The pairing can be checked here: coul1_1b takes the g value of coul1_2g, which is 1, and
        ' coul1_1g takes the h value of coul1_2h, which is 3.
        If couleur1 = "coul1_1b" Then couleur = 1

        ' In this block, each digit is the one before it moved one step the other way from the
        ' first block. Here g takes the previous b value, d takes the previous g value, and b
        ' takes the previous d value. For 1, digit 1 (3, 2, 1) for g, d, b becomes digit 3 (1, 3,
        ' 2).
        If couleur1 = "coul1_3g" Then couleur = 1
        ' Digit 3 of number 1 reads (1, 3, 2) for g, d, b, which is first-block digit 4, (2, 3, 1)
        ' for g, d, h, read backwards. So the reverse relation named for digit 1 also links digit
        ' 3 here to digit 4 there.
        If couleur1 = "coul1_3d" Then couleur = 3
        If couleur1 = "coul1_3b" Then couleur = 2

        ' The same step on digit 3 gives digit 5, (2, 1, 3) for 1, and one more step brings back
        ' digit 1. So digits 1, 3 and 5 each hold a distinct turn, and one key prefix never puts
        ' the same colour on two letters.
        If couleur1 = "coul1_5g" Then couleur = 2
        ' Digit 5 of number 1 reads (2, 1, 3), which is first-block digit 6, (3, 1, 2), read
        ' backwards. As a result, the d values of number 1 run 2, 3, 1 across digits 1, 3, 5, the
        ' same as across digits 2, 4, 6 in the first block.
        If couleur1 = "coul1_5d" Then couleur = 1
        If couleur1 = "coul1_5b" Then couleur = 3

        '2
        If couleur1 = "coul2_1g" Then couleur = 3
        ' Numbers 2, 3 and 4 repeat number 1 here too, so all four give the same colour for the
        ' same digit and letter in both blocks. For instance, "coul2_1d", "coul3_1d" and
        ' "coul4_1d" all set couleur to 2.
        If couleur1 = "coul2_1d" Then couleur = 2
        If couleur1 = "coul2_1b" Then couleur = 1

        If couleur1 = "coul2_3g" Then couleur = 1
        If couleur1 = "coul2_3d" Then couleur = 3
        If couleur1 = "coul2_3b" Then couleur = 2

        If couleur1 = "coul2_5g" Then couleur = 2
        If couleur1 = "coul2_5d" Then couleur = 1
        If couleur1 = "coul2_5b" Then couleur = 3


        '3
        If couleur1 = "coul3_1g" Then couleur = 3
        If couleur1 = "coul3_1d" Then couleur = 2
        If couleur1 = "coul3_1b" Then couleur = 1

        If couleur1 = "coul3_3g" Then couleur = 1
        If couleur1 = "coul3_3d" Then couleur = 3
        If couleur1 = "coul3_3b" Then couleur = 2

        If couleur1 = "coul3_5g" Then couleur = 2
        If couleur1 = "coul3_5d" Then couleur = 1
        If couleur1 = "coul3_5b" Then couleur = 3

        '4

        If couleur1 = "coul4_1g" Then couleur = 3
        ' Short comments such as '4' mark which number the following nine lines serve. The result
        ' depends only on the literal in each test, so a label and its lines can drift apart
        ' without any effect on couleur.
        If couleur1 = "coul4_1d" Then couleur = 2
        If couleur1 = "coul4_1b" Then couleur = 1

        If couleur1 = "coul4_3g" Then couleur = 1
        If couleur1 = "coul4_3d" Then couleur = 3
        If couleur1 = "coul4_3b" Then couleur = 2

        If couleur1 = "coul4_5g" Then couleur = 2
        If couleur1 = "coul4_5d" Then couleur = 1
        If couleur1 = "coul4_5b" Then couleur = 3

        '5

        If couleur1 = "coul5_1g" Then couleur = 2
        ' Number 5 gives (2, 3, 1) on g, d, b here, so "coul5_1g" sets couleur to 2 while
        ' "coul1_1g" sets it to 3. The run boundaries in this block, 1 to 4, 5 to 10 and so on,
        ' are the same as in the first block.
        If couleur1 = "coul5_1d" Then couleur = 3
        If couleur1 = "coul5_1b" Then couleur = 1

        ' For 5 to 10 in this block, digit 1 is (2, 3, 1) for g, d, b, the reverse of their (1, 3,
        ' 2) in the first block. Digit 3 then reads (1, 2, 3) and digit 5 reads (3, 1, 2).
        If couleur1 = "coul5_3g" Then couleur = 1
        ' Digit 3 of number 5, (1, 2, 3), follows from digit 1 by this block's step. g takes digit
        ' 1's b value 1, d takes its g value 2, and b takes its d value 3.
        If couleur1 = "coul5_3d" Then couleur = 2
        If couleur1 = "coul5_3b" Then couleur = 3

        If couleur1 = "coul5_5g" Then couleur = 3
        If couleur1 = "coul5_5d" Then couleur = 1
        If couleur1 = "coul5_5b" Then couleur = 2

        '6
        If couleur1 = "coul6_1g" Then couleur = 2
        ' Numbers 6 to 10 repeat the nine values of 5 in this block, as they do in the first
        ' block, so each of them pairs with its own first-block lines in the same way.
        If couleur1 = "coul6_1d" Then couleur = 3
        If couleur1 = "coul6_1b" Then couleur = 1

        If couleur1 = "coul6_3g" Then couleur = 1
        If couleur1 = "coul6_3d" Then couleur = 2
        If couleur1 = "coul6_3b" Then couleur = 3

        If couleur1 = "coul6_5g" Then couleur = 3
        If couleur1 = "coul6_5d" Then couleur = 1
        If couleur1 = "coul6_5b" Then couleur = 2


        '7
        If couleur1 = "coul7_1g" Then couleur = 2
        If couleur1 = "coul7_1d" Then couleur = 3
        If couleur1 = "coul7_1b" Then couleur = 1

        If couleur1 = "coul7_3g" Then couleur = 1
        If couleur1 = "coul7_3d" Then couleur = 2
        If couleur1 = "coul7_3b" Then couleur = 3

        If couleur1 = "coul7_5g" Then couleur = 3
        If couleur1 = "coul7_5d" Then couleur = 1
        If couleur1 = "coul7_5b" Then couleur = 2

        '8
        If couleur1 = "coul8_1g" Then couleur = 2
        If couleur1 = "coul8_1d" Then couleur = 3
        If couleur1 = "coul8_1b" Then couleur = 1

        If couleur1 = "coul8_3g" Then couleur = 1
        If couleur1 = "coul8_3d" Then couleur = 2
        If couleur1 = "coul8_3b" Then couleur = 3

        If couleur1 = "coul8_5g" Then couleur = 3
        If couleur1 = "coul8_5d" Then couleur = 1
        If couleur1 = "coul8_5b" Then couleur = 2


        '9
        If couleur1 = "coul9_1g" Then couleur = 2
        If couleur1 = "coul9_1d" Then couleur = 3
        If couleur1 = "coul9_1b" Then couleur = 1

        If couleur1 = "coul9_3g" Then couleur = 1
        If couleur1 = "coul9_3d" Then couleur = 2
        If couleur1 = "coul9_3b" Then couleur = 3

        If couleur1 = "coul9_5g" Then couleur = 3
        If couleur1 = "coul9_5d" Then couleur = 1
        If couleur1 = "coul9_5b" Then couleur = 2


        '10
        If couleur1 = "coul10_1g" Then couleur = 2
        ' The pairing can be checked on number 10. "coul10_2h" gives 2 in the first block, and
        ' "coul10_1g" gives 2 here. Both d lines give 3. "coul10_2g" gives 1, and "coul10_1b"
        ' gives 1.
        If couleur1 = "coul10_1d" Then couleur = 3
        If couleur1 = "coul10_1b" Then couleur = 1

        If couleur1 = "coul10_3g" Then couleur = 1
        If couleur1 = "coul10_3d" Then couleur = 2
        If couleur1 = "coul10_3b" Then couleur = 3

        If couleur1 = "coul10_5g" Then couleur = 3
        If couleur1 = "coul10_5d" Then couleur = 1
        If couleur1 = "coul10_5b" Then couleur = 2


        '11
        If couleur1 = "coul11_1g" Then couleur = 1
        ' Number 11 gives (1, 3, 2) for digit 1. Compared with number 5's (2, 3, 1), the g and b
        ' values trade places while d stays 3, the mirror of how g and h trade between 5 and 11 in
        ' the first block.
        If couleur1 = "coul11_1d" Then couleur = 3
        If couleur1 = "coul11_1b" Then couleur = 2

        ' For 11 to 15, digit 1 is (1, 3, 2), the reverse of their (2, 3, 1) in the first block.
        ' Digit 3 reads (2, 1, 3) and digit 5 reads (3, 2, 1).
        If couleur1 = "coul11_3g" Then couleur = 2
        ' coul11_3d gives 1, the same as coul11_4d in the first block, since the pairing of digit
        ' 3 with digit 4 keeps d. The value also follows from this block's step, where d takes
        ' digit 1's g value, 1.
        If couleur1 = "coul11_3d" Then couleur = 1
        If couleur1 = "coul11_3b" Then couleur = 3

        If couleur1 = "coul11_5g" Then couleur = 3
        If couleur1 = "coul11_5d" Then couleur = 2
        ' coul11_5b gives 1, which is the g value of coul11_6g in the first block, again by the g
        ' to b pairing.
        If couleur1 = "coul11_5b" Then couleur = 1


        '12
        If couleur1 = "coul12_1g" Then couleur = 1
        If couleur1 = "coul12_1d" Then couleur = 3
        If couleur1 = "coul12_1b" Then couleur = 2

        If couleur1 = "coul12_3g" Then couleur = 2
        If couleur1 = "coul12_3d" Then couleur = 1
        If couleur1 = "coul12_3b" Then couleur = 3

        If couleur1 = "coul12_5g" Then couleur = 3
        If couleur1 = "coul12_5d" Then couleur = 2
        If couleur1 = "coul12_5b" Then couleur = 1


        '13
        If couleur1 = "coul13_1g" Then couleur = 1
        If couleur1 = "coul13_1d" Then couleur = 3
        If couleur1 = "coul13_1b" Then couleur = 2

        If couleur1 = "coul13_3g" Then couleur = 2
        If couleur1 = "coul13_3d" Then couleur = 1
        If couleur1 = "coul13_3b" Then couleur = 3

        If couleur1 = "coul13_5g" Then couleur = 3
        If couleur1 = "coul13_5d" Then couleur = 2
        If couleur1 = "coul13_5b" Then couleur = 1


        '14
        If couleur1 = "coul14_1g" Then couleur = 1
        If couleur1 = "coul14_1d" Then couleur = 3
        If couleur1 = "coul14_1b" Then couleur = 2

        If couleur1 = "coul14_3g" Then couleur = 2
        If couleur1 = "coul14_3d" Then couleur = 1
        If couleur1 = "coul14_3b" Then couleur = 3

        If couleur1 = "coul14_5g" Then couleur = 3
        If couleur1 = "coul14_5d" Then couleur = 2
        If couleur1 = "coul14_5b" Then couleur = 1


        '15
        If couleur1 = "coul15_1g" Then couleur = 1
        If couleur1 = "coul15_1d" Then couleur = 3
        If couleur1 = "coul15_1b" Then couleur = 2

        If couleur1 = "coul15_3g" Then couleur = 2
        If couleur1 = "coul15_3d" Then couleur = 1
        If couleur1 = "coul15_3b" Then couleur = 3

        If couleur1 = "coul15_5g" Then couleur = 3
        If couleur1 = "coul15_5d" Then couleur = 2
        If couleur1 = "coul15_5b" Then couleur = 1


        '16
        If couleur1 = "coul16_1g" Then couleur = 2
        ' Number 16 again gives (2, 3, 1) for digit 1, the same as 5. This keeps the run of 16 to
        ' 32 in this block in step with the same run in the first block.
        If couleur1 = "coul16_1d" Then couleur = 3
        If couleur1 = "coul16_1b" Then couleur = 1

        ' Numbers 16 to 32 repeat 5 to 10 line for line, just as they do in the first block.
        If couleur1 = "coul16_3g" Then couleur = 1
        ' coul16_3d gives 2, as coul16_4d does in the first block, because the pairing keeps the d
        ' value.
        If couleur1 = "coul16_3d" Then couleur = 2
        If couleur1 = "coul16_3b" Then couleur = 3

        If couleur1 = "coul16_5g" Then couleur = 3
        If couleur1 = "coul16_5d" Then couleur = 1
        If couleur1 = "coul16_5b" Then couleur = 2


        '17
        If couleur1 = "coul17_1g" Then couleur = 2
        If couleur1 = "coul17_1d" Then couleur = 3
        If couleur1 = "coul17_1b" Then couleur = 1

        If couleur1 = "coul17_3g" Then couleur = 1
        If couleur1 = "coul17_3d" Then couleur = 2
        If couleur1 = "coul17_3b" Then couleur = 3

        If couleur1 = "coul17_5g" Then couleur = 3
        If couleur1 = "coul17_5d" Then couleur = 1
        If couleur1 = "coul17_5b" Then couleur = 2


        '18
        If couleur1 = "coul18_1g" Then couleur = 2
        If couleur1 = "coul18_1d" Then couleur = 3
        If couleur1 = "coul18_1b" Then couleur = 1

        If couleur1 = "coul18_3g" Then couleur = 1
        If couleur1 = "coul18_3d" Then couleur = 2
        If couleur1 = "coul18_3b" Then couleur = 3

        If couleur1 = "coul18_5g" Then couleur = 3
        If couleur1 = "coul18_5d" Then couleur = 1
        If couleur1 = "coul18_5b" Then couleur = 2


        '19
        If couleur1 = "coul19_1g" Then couleur = 2
        If couleur1 = "coul19_1d" Then couleur = 3
        If couleur1 = "coul19_1b" Then couleur = 1

        If couleur1 = "coul19_3g" Then couleur = 1
        If couleur1 = "coul19_3d" Then couleur = 2
        If couleur1 = "coul19_3b" Then couleur = 3

        If couleur1 = "coul19_5g" Then couleur = 3
        If couleur1 = "coul19_5d" Then couleur = 1
        If couleur1 = "coul19_5b" Then couleur = 2


        '20
        If couleur1 = "coul20_1g" Then couleur = 2
        If couleur1 = "coul20_1d" Then couleur = 3
        If couleur1 = "coul20_1b" Then couleur = 1

        If couleur1 = "coul20_3g" Then couleur = 1
        If couleur1 = "coul20_3d" Then couleur = 2
        If couleur1 = "coul20_3b" Then couleur = 3

        If couleur1 = "coul20_5g" Then couleur = 3
        If couleur1 = "coul20_5d" Then couleur = 1
        If couleur1 = "coul20_5b" Then couleur = 2


        '21
        If couleur1 = "coul21_1g" Then couleur = 2
        If couleur1 = "coul21_1d" Then couleur = 3
        If couleur1 = "coul21_1b" Then couleur = 1

        If couleur1 = "coul21_3g" Then couleur = 1
        If couleur1 = "coul21_3d" Then couleur = 2
        If couleur1 = "coul21_3b" Then couleur = 3

        If couleur1 = "coul21_5g" Then couleur = 3
        If couleur1 = "coul21_5d" Then couleur = 1
        If couleur1 = "coul21_5b" Then couleur = 2


        '22
        If couleur1 = "coul22_1g" Then couleur = 2
        If couleur1 = "coul22_1d" Then couleur = 3
        If couleur1 = "coul22_1b" Then couleur = 1

        If couleur1 = "coul22_3g" Then couleur = 1
        If couleur1 = "coul22_3d" Then couleur = 2
        If couleur1 = "coul22_3b" Then couleur = 3

        If couleur1 = "coul22_5g" Then couleur = 3
        If couleur1 = "coul22_5d" Then couleur = 1
        If couleur1 = "coul22_5b" Then couleur = 2


        '23
        If couleur1 = "coul23_1g" Then couleur = 2
        If couleur1 = "coul23_1d" Then couleur = 3
        If couleur1 = "coul23_1b" Then couleur = 1

        If couleur1 = "coul23_3g" Then couleur = 1
        If couleur1 = "coul23_3d" Then couleur = 2
        If couleur1 = "coul23_3b" Then couleur = 3

        If couleur1 = "coul23_5g" Then couleur = 3
        If couleur1 = "coul23_5d" Then couleur = 1
        If couleur1 = "coul23_5b" Then couleur = 2


        '24
        If couleur1 = "coul24_1g" Then couleur = 2
        If couleur1 = "coul24_1d" Then couleur = 3
        If couleur1 = "coul24_1b" Then couleur = 1

        ' coul24_3g gives 1, the value of coul24_4h in the first block, in line with the h to g
        ' pairing between digits 4 and 3.
        If couleur1 = "coul24_3g" Then couleur = 1
        If couleur1 = "coul24_3d" Then couleur = 2
        If couleur1 = "coul24_3b" Then couleur = 3

        If couleur1 = "coul24_5g" Then couleur = 3
        If couleur1 = "coul24_5d" Then couleur = 1
        If couleur1 = "coul24_5b" Then couleur = 2


        '25
        If couleur1 = "coul25_1g" Then couleur = 2
        If couleur1 = "coul25_1d" Then couleur = 3
        If couleur1 = "coul25_1b" Then couleur = 1

        If couleur1 = "coul25_3g" Then couleur = 1
        If couleur1 = "coul25_3d" Then couleur = 2
        If couleur1 = "coul25_3b" Then couleur = 3

        If couleur1 = "coul25_5g" Then couleur = 3
        If couleur1 = "coul25_5d" Then couleur = 1
        If couleur1 = "coul25_5b" Then couleur = 2


        '26
        If couleur1 = "coul26_1g" Then couleur = 2
        If couleur1 = "coul26_1d" Then couleur = 3
        If couleur1 = "coul26_1b" Then couleur = 1

        If couleur1 = "coul26_3g" Then couleur = 1
        If couleur1 = "coul26_3d" Then couleur = 2
        If couleur1 = "coul26_3b" Then couleur = 3

        If couleur1 = "coul26_5g" Then couleur = 3
        If couleur1 = "coul26_5d" Then couleur = 1
        If couleur1 = "coul26_5b" Then couleur = 2


        '27
        If couleur1 = "coul27_1g" Then couleur = 2
        If couleur1 = "coul27_1d" Then couleur = 3
        If couleur1 = "coul27_1b" Then couleur = 1

        If couleur1 = "coul27_3g" Then couleur = 1
        If couleur1 = "coul27_3d" Then couleur = 2
        If couleur1 = "coul27_3b" Then couleur = 3

        If couleur1 = "coul27_5g" Then couleur = 3
        If couleur1 = "coul27_5d" Then couleur = 1
        If couleur1 = "coul27_5b" Then couleur = 2


        '28
        If couleur1 = "coul28_1g" Then couleur = 2
        If couleur1 = "coul28_1d" Then couleur = 3
        If couleur1 = "coul28_1b" Then couleur = 1

        If couleur1 = "coul28_3g" Then couleur = 1
        If couleur1 = "coul28_3d" Then couleur = 2
        If couleur1 = "coul28_3b" Then couleur = 3

        If couleur1 = "coul28_5g" Then couleur = 3
        If couleur1 = "coul28_5d" Then couleur = 1
        If couleur1 = "coul28_5b" Then couleur = 2


        '29

        If couleur1 = "coul29_1g" Then couleur = 2
        If couleur1 = "coul29_1d" Then couleur = 3
        If couleur1 = "coul29_1b" Then couleur = 1

        If couleur1 = "coul29_3g" Then couleur = 1
        If couleur1 = "coul29_3d" Then couleur = 2
        If couleur1 = "coul29_3b" Then couleur = 3

        If couleur1 = "coul29_5g" Then couleur = 3
        If couleur1 = "coul29_5d" Then couleur = 1
        If couleur1 = "coul29_5b" Then couleur = 2


        '30
        If couleur1 = "coul30_1g" Then couleur = 2
        If couleur1 = "coul30_1d" Then couleur = 3
        If couleur1 = "coul30_1b" Then couleur = 1

        If couleur1 = "coul30_3g" Then couleur = 1
        If couleur1 = "coul30_3d" Then couleur = 2
        If couleur1 = "coul30_3b" Then couleur = 3

        If couleur1 = "coul30_5g" Then couleur = 3
        If couleur1 = "coul30_5d" Then couleur = 1
        If couleur1 = "coul30_5b" Then couleur = 2


        '31
        If couleur1 = "coul31_1g" Then couleur = 2
        If couleur1 = "coul31_1d" Then couleur = 3
        If couleur1 = "coul31_1b" Then couleur = 1

        If couleur1 = "coul31_3g" Then couleur = 1
        If couleur1 = "coul31_3d" Then couleur = 2
        If couleur1 = "coul31_3b" Then couleur = 3

        If couleur1 = "coul31_5g" Then couleur = 3
        If couleur1 = "coul31_5d" Then couleur = 1
        If couleur1 = "coul31_5b" Then couleur = 2


        '32
        If couleur1 = "coul32_1g" Then couleur = 2
        If couleur1 = "coul32_1d" Then couleur = 3
        ' Number 32 closes this run, and number 33 switches to the values of 11 to 15. So
        ' "coul32_1b" gives 1, while "coul33_1b" gives 2.
        If couleur1 = "coul32_1b" Then couleur = 1

        If couleur1 = "coul32_3g" Then couleur = 1
        If couleur1 = "coul32_3d" Then couleur = 2
        If couleur1 = "coul32_3b" Then couleur = 3

        If couleur1 = "coul32_5g" Then couleur = 3
        If couleur1 = "coul32_5d" Then couleur = 1
        If couleur1 = "coul32_5b" Then couleur = 2


        '33
        If couleur1 = "coul33_1g" Then couleur = 1
        ' Number 33 gives (1, 3, 2) for digit 1, matching number 11. It also pairs with its own
        ' first-block lines: "coul33_2h" is 1 and "coul33_1g" is 1, while "coul33_2g" is 2 and
        ' "coul33_1b" is 2.
        If couleur1 = "coul33_1d" Then couleur = 3
        If couleur1 = "coul33_1b" Then couleur = 2

        ' Numbers 33 to 40 repeat 11 to 15 line for line, just as they do in the first block.
        If couleur1 = "coul33_3g" Then couleur = 2
        If couleur1 = "coul33_3d" Then couleur = 1
        If couleur1 = "coul33_3b" Then couleur = 3

        If couleur1 = "coul33_5g" Then couleur = 3
        If couleur1 = "coul33_5d" Then couleur = 2
        If couleur1 = "coul33_5b" Then couleur = 1


        '34

        If couleur1 = "coul34_1g" Then couleur = 1
        If couleur1 = "coul34_1d" Then couleur = 3
        If couleur1 = "coul34_1b" Then couleur = 2

        If couleur1 = "coul34_3g" Then couleur = 2
        If couleur1 = "coul34_3d" Then couleur = 1
        If couleur1 = "coul34_3b" Then couleur = 3

        If couleur1 = "coul34_5g" Then couleur = 3
        If couleur1 = "coul34_5d" Then couleur = 2
        If couleur1 = "coul34_5b" Then couleur = 1


        '35
        If couleur1 = "coul35_1g" Then couleur = 1
        If couleur1 = "coul35_1d" Then couleur = 3
        If couleur1 = "coul35_1b" Then couleur = 2

        If couleur1 = "coul35_3g" Then couleur = 2
        If couleur1 = "coul35_3d" Then couleur = 1
        If couleur1 = "coul35_3b" Then couleur = 3

        If couleur1 = "coul35_5g" Then couleur = 3
        If couleur1 = "coul35_5d" Then couleur = 2
        If couleur1 = "coul35_5b" Then couleur = 1


        '36
        If couleur1 = "coul36_1g" Then couleur = 1
        If couleur1 = "coul36_1d" Then couleur = 3
        If couleur1 = "coul36_1b" Then couleur = 2

        If couleur1 = "coul36_3g" Then couleur = 2
        If couleur1 = "coul36_3d" Then couleur = 1
        If couleur1 = "coul36_3b" Then couleur = 3

        If couleur1 = "coul36_5g" Then couleur = 3
        If couleur1 = "coul36_5d" Then couleur = 2
        If couleur1 = "coul36_5b" Then couleur = 1


        '37
        If couleur1 = "coul37_1g" Then couleur = 1
        If couleur1 = "coul37_1d" Then couleur = 3
        If couleur1 = "coul37_1b" Then couleur = 2

        If couleur1 = "coul37_3g" Then couleur = 2
        If couleur1 = "coul37_3d" Then couleur = 1
        If couleur1 = "coul37_3b" Then couleur = 3

        If couleur1 = "coul37_5g" Then couleur = 3
        If couleur1 = "coul37_5d" Then couleur = 2
        If couleur1 = "coul37_5b" Then couleur = 1


        '38
        If couleur1 = "coul38_1g" Then couleur = 1
        If couleur1 = "coul38_1d" Then couleur = 3
        If couleur1 = "coul38_1b" Then couleur = 2

        If couleur1 = "coul38_3g" Then couleur = 2
        If couleur1 = "coul38_3d" Then couleur = 1
        If couleur1 = "coul38_3b" Then couleur = 3

        If couleur1 = "coul38_5g" Then couleur = 3
        If couleur1 = "coul38_5d" Then couleur = 2
        If couleur1 = "coul38_5b" Then couleur = 1


        '39
        If couleur1 = "coul39_1g" Then couleur = 1
        If couleur1 = "coul39_1d" Then couleur = 3
        If couleur1 = "coul39_1b" Then couleur = 2

        If couleur1 = "coul39_3g" Then couleur = 2
        If couleur1 = "coul39_3d" Then couleur = 1
        If couleur1 = "coul39_3b" Then couleur = 3

        If couleur1 = "coul39_5g" Then couleur = 3
        If couleur1 = "coul39_5d" Then couleur = 2
        If couleur1 = "coul39_5b" Then couleur = 1


        '40
        If couleur1 = "coul40_1g" Then couleur = 1
        If couleur1 = "coul40_1d" Then couleur = 3
        ' Number 40 is the last number in this block whose colours come only from 1, 2 and 3.
        If couleur1 = "coul40_1b" Then couleur = 2

        If couleur1 = "coul40_3g" Then couleur = 2
        If couleur1 = "coul40_3d" Then couleur = 1
        If couleur1 = "coul40_3b" Then couleur = 3

        If couleur1 = "coul40_5g" Then couleur = 3
        If couleur1 = "coul40_5d" Then couleur = 2
        If couleur1 = "coul40_5b" Then couleur = 1


        '41
        If couleur1 = "coul41_1g" Then couleur = 4
        ' Number 41 is the first in this block to use colour 4. Its lines are number 1's lines of
        ' this block with 3 renamed to 4, the same renaming its first-block lines use, so the
        ' pairing between the blocks still holds.
        If couleur1 = "coul41_1d" Then couleur = 2
        If couleur1 = "coul41_1b" Then couleur = 1

        ' For 41 to 47, digit 1 is (4, 2, 1), the reverse of their (1, 2, 4) in the first block.
        ' Digit 3 reads (1, 4, 2) and digit 5 reads (2, 1, 4). As in the first block, only 1, 2
        ' and 4 are used.
        If couleur1 = "coul41_3g" Then couleur = 1
        ' coul41_3d gives 4, the same as coul41_4d in the first block.
        If couleur1 = "coul41_3d" Then couleur = 4
        If couleur1 = "coul41_3b" Then couleur = 2

        If couleur1 = "coul41_5g" Then couleur = 2
        If couleur1 = "coul41_5d" Then couleur = 1
        If couleur1 = "coul41_5b" Then couleur = 4


        '42
        If couleur1 = "coul42_1g" Then couleur = 4
        If couleur1 = "coul42_1d" Then couleur = 2
        If couleur1 = "coul42_1b" Then couleur = 1

        If couleur1 = "coul42_3g" Then couleur = 1
        If couleur1 = "coul42_3d" Then couleur = 4
        If couleur1 = "coul42_3b" Then couleur = 2

        If couleur1 = "coul42_5g" Then couleur = 2
        If couleur1 = "coul42_5d" Then couleur = 1
        If couleur1 = "coul42_5b" Then couleur = 4


        '43
        If couleur1 = "coul43_1g" Then couleur = 4
        If couleur1 = "coul43_1d" Then couleur = 2
        If couleur1 = "coul43_1b" Then couleur = 1

        If couleur1 = "coul43_3g" Then couleur = 1
        If couleur1 = "coul43_3d" Then couleur = 4
        If couleur1 = "coul43_3b" Then couleur = 2

        If couleur1 = "coul43_5g" Then couleur = 2
        If couleur1 = "coul43_5d" Then couleur = 1
        If couleur1 = "coul43_5b" Then couleur = 4


        '44
        If couleur1 = "coul44_1g" Then couleur = 4
        If couleur1 = "coul44_1d" Then couleur = 2
        If couleur1 = "coul44_1b" Then couleur = 1

        If couleur1 = "coul44_3g" Then couleur = 1
        If couleur1 = "coul44_3d" Then couleur = 4
        If couleur1 = "coul44_3b" Then couleur = 2

        If couleur1 = "coul44_5g" Then couleur = 2
        If couleur1 = "coul44_5d" Then couleur = 1
        If couleur1 = "coul44_5b" Then couleur = 4


        '45
        If couleur1 = "coul45_1g" Then couleur = 4
        If couleur1 = "coul45_1d" Then couleur = 2
        If couleur1 = "coul45_1b" Then couleur = 1

        If couleur1 = "coul45_3g" Then couleur = 1
        If couleur1 = "coul45_3d" Then couleur = 4
        If couleur1 = "coul45_3b" Then couleur = 2

        If couleur1 = "coul45_5g" Then couleur = 2
        If couleur1 = "coul45_5d" Then couleur = 1
        If couleur1 = "coul45_5b" Then couleur = 4


        '46
        If couleur1 = "coul46_1g" Then couleur = 4
        If couleur1 = "coul46_1d" Then couleur = 2
        If couleur1 = "coul46_1b" Then couleur = 1

        If couleur1 = "coul46_3g" Then couleur = 1
        If couleur1 = "coul46_3d" Then couleur = 4
        If couleur1 = "coul46_3b" Then couleur = 2

        If couleur1 = "coul46_5g" Then couleur = 2
        If couleur1 = "coul46_5d" Then couleur = 1
        If couleur1 = "coul46_5b" Then couleur = 4


        '47
        If couleur1 = "coul47_1g" Then couleur = 4
        If couleur1 = "coul47_1d" Then couleur = 2
        If couleur1 = "coul47_1b" Then couleur = 1

        If couleur1 = "coul47_3g" Then couleur = 1
        If couleur1 = "coul47_3d" Then couleur = 4
        If couleur1 = "coul47_3b" Then couleur = 2

        If couleur1 = "coul47_5g" Then couleur = 2
        If couleur1 = "coul47_5d" Then couleur = 1
        If couleur1 = "coul47_5b" Then couleur = 4


        '48
        If couleur1 = "coul48_1g" Then couleur = 4
        ' Number 48 is number 1 of this block with 2 renamed to 3 and 3 renamed to 4, the same
        ' renaming its first-block lines use. So "coul48_1g" gives 4 where "coul1_1g" gives 3, and
        ' "coul48_1b" keeps 1.
        If couleur1 = "coul48_1d" Then couleur = 3
        If couleur1 = "coul48_1b" Then couleur = 1

        ' For 48 to 54, digit 1 is (4, 3, 1), digit 3 is (1, 4, 3) and digit 5 is (3, 1, 4). As in
        ' the first block, only 1, 3 and 4 are used.
        If couleur1 = "coul48_3g" Then couleur = 1
        ' coul48_3d gives 4, the same as coul48_4d in the first block. No line for 48 to 54 in
        ' this block sets couleur to 2.
        If couleur1 = "coul48_3d" Then couleur = 4
        If couleur1 = "coul48_3b" Then couleur = 3

        If couleur1 = "coul48_5g" Then couleur = 3
        If couleur1 = "coul48_5d" Then couleur = 1
        If couleur1 = "coul48_5b" Then couleur = 4


        '49
        If couleur1 = "coul49_1g" Then couleur = 4
        If couleur1 = "coul49_1d" Then couleur = 3
        If couleur1 = "coul49_1b" Then couleur = 1

        If couleur1 = "coul49_3g" Then couleur = 1
        If couleur1 = "coul49_3d" Then couleur = 4
        If couleur1 = "coul49_3b" Then couleur = 3

        If couleur1 = "coul49_5g" Then couleur = 3
        If couleur1 = "coul49_5d" Then couleur = 1
        If couleur1 = "coul49_5b" Then couleur = 4


        '50
        If couleur1 = "coul50_1g" Then couleur = 4
        If couleur1 = "coul50_1d" Then couleur = 3
        If couleur1 = "coul50_1b" Then couleur = 1

        If couleur1 = "coul50_3g" Then couleur = 1
        If couleur1 = "coul50_3d" Then couleur = 4
        If couleur1 = "coul50_3b" Then couleur = 3

        If couleur1 = "coul50_5g" Then couleur = 3
        If couleur1 = "coul50_5d" Then couleur = 1
        If couleur1 = "coul50_5b" Then couleur = 4


        '51
        If couleur1 = "coul51_1g" Then couleur = 4
        If couleur1 = "coul51_1d" Then couleur = 3
        If couleur1 = "coul51_1b" Then couleur = 1

        If couleur1 = "coul51_3g" Then couleur = 1
        If couleur1 = "coul51_3d" Then couleur = 4
        If couleur1 = "coul51_3b" Then couleur = 3

        If couleur1 = "coul51_5g" Then couleur = 3
        If couleur1 = "coul51_5d" Then couleur = 1
        If couleur1 = "coul51_5b" Then couleur = 4


        '52
        If couleur1 = "coul52_1g" Then couleur = 4
        If couleur1 = "coul52_1d" Then couleur = 3
        If couleur1 = "coul52_1b" Then couleur = 1

        If couleur1 = "coul52_3g" Then couleur = 1
        If couleur1 = "coul52_3d" Then couleur = 4
        If couleur1 = "coul52_3b" Then couleur = 3

        If couleur1 = "coul52_5g" Then couleur = 3
        If couleur1 = "coul52_5d" Then couleur = 1
        If couleur1 = "coul52_5b" Then couleur = 4


        '53
        If couleur1 = "coul53_1g" Then couleur = 4
        If couleur1 = "coul53_1d" Then couleur = 3
        If couleur1 = "coul53_1b" Then couleur = 1

        If couleur1 = "coul53_3g" Then couleur = 1
        If couleur1 = "coul53_3d" Then couleur = 4
        If couleur1 = "coul53_3b" Then couleur = 3

        If couleur1 = "coul53_5g" Then couleur = 3
        If couleur1 = "coul53_5d" Then couleur = 1
        If couleur1 = "coul53_5b" Then couleur = 4


        '54
        If couleur1 = "coul54_1g" Then couleur = 4
        If couleur1 = "coul54_1d" Then couleur = 3
        If couleur1 = "coul54_1b" Then couleur = 1

        If couleur1 = "coul54_3g" Then couleur = 1
        If couleur1 = "coul54_3d" Then couleur = 4
        If couleur1 = "coul54_3b" Then couleur = 3

        If couleur1 = "coul54_5g" Then couleur = 3
        If couleur1 = "coul54_5d" Then couleur = 1
        If couleur1 = "coul54_5b" Then couleur = 4


        '55
        If couleur1 = "coul55_1g" Then couleur = 4
        ' Number 55 is number 1 of this block with every colour raised by one, so (3, 2, 1)
        ' becomes (4, 3, 2). Colour 1 is absent for 55 to 61, so no key in this run can set
        ' couleur to 1.
        If couleur1 = "coul55_1d" Then couleur = 3
        If couleur1 = "coul55_1b" Then couleur = 2

        ' For 55 to 61, digit 1 is (4, 3, 2), digit 3 is (2, 4, 3) and digit 5 is (3, 2, 4). As in
        ' the first block, only 2, 3 and 4 are used. 61 is the highest number matched in either
        ' block.
        If couleur1 = "coul55_3g" Then couleur = 2
        ' coul55_3d gives 4, as coul55_4d does in the first block.
        If couleur1 = "coul55_3d" Then couleur = 4
        If couleur1 = "coul55_3b" Then couleur = 3

        If couleur1 = "coul55_5g" Then couleur = 3
        If couleur1 = "coul55_5d" Then couleur = 2
        If couleur1 = "coul55_5b" Then couleur = 4


        '56
        If couleur1 = "coul56_1g" Then couleur = 4
        If couleur1 = "coul56_1d" Then couleur = 3
        If couleur1 = "coul56_1b" Then couleur = 2

        If couleur1 = "coul56_3g" Then couleur = 2
        If couleur1 = "coul56_3d" Then couleur = 4
        If couleur1 = "coul56_3b" Then couleur = 3

        If couleur1 = "coul56_5g" Then couleur = 3
        If couleur1 = "coul56_5d" Then couleur = 2
        If couleur1 = "coul56_5b" Then couleur = 4


        '57
        If couleur1 = "coul57_1g" Then couleur = 4
        If couleur1 = "coul57_1d" Then couleur = 3
        If couleur1 = "coul57_1b" Then couleur = 2

        If couleur1 = "coul57_3g" Then couleur = 2
        If couleur1 = "coul57_3d" Then couleur = 4
        If couleur1 = "coul57_3b" Then couleur = 3

        If couleur1 = "coul57_5g" Then couleur = 3
        If couleur1 = "coul57_5d" Then couleur = 2
        If couleur1 = "coul57_5b" Then couleur = 4


        '58
        If couleur1 = "coul58_1g" Then couleur = 4
        If couleur1 = "coul58_1d" Then couleur = 3
        If couleur1 = "coul58_1b" Then couleur = 2

        If couleur1 = "coul58_3g" Then couleur = 2
        If couleur1 = "coul58_3d" Then couleur = 4
        If couleur1 = "coul58_3b" Then couleur = 3

        If couleur1 = "coul58_5g" Then couleur = 3
        If couleur1 = "coul58_5d" Then couleur = 2
        If couleur1 = "coul58_5b" Then couleur = 4


        '59
        If couleur1 = "coul59_1g" Then couleur = 4
        If couleur1 = "coul59_1d" Then couleur = 3
        If couleur1 = "coul59_1b" Then couleur = 2

        If couleur1 = "coul59_3g" Then couleur = 2
        If couleur1 = "coul59_3d" Then couleur = 4
        If couleur1 = "coul59_3b" Then couleur = 3

        If couleur1 = "coul59_5g" Then couleur = 3
        If couleur1 = "coul59_5d" Then couleur = 2
        If couleur1 = "coul59_5b" Then couleur = 4


        '60
        If couleur1 = "coul60_1g" Then couleur = 4
        If couleur1 = "coul60_1d" Then couleur = 3
        If couleur1 = "coul60_1b" Then couleur = 2

        If couleur1 = "coul60_3g" Then couleur = 2
        If couleur1 = "coul60_3d" Then couleur = 4
        If couleur1 = "coul60_3b" Then couleur = 3

        If couleur1 = "coul60_5g" Then couleur = 3
        If couleur1 = "coul60_5d" Then couleur = 2
        If couleur1 = "coul60_5b" Then couleur = 4


        '61
        If couleur1 = "coul61_1g" Then couleur = 4
        If couleur1 = "coul61_1d" Then couleur = 3
        If couleur1 = "coul61_1b" Then couleur = 2

        If couleur1 = "coul61_3g" Then couleur = 2
        If couleur1 = "coul61_3d" Then couleur = 4
        If couleur1 = "coul61_3b" Then couleur = 3

        If couleur1 = "coul61_5g" Then couleur = 3
        If couleur1 = "coul61_5d" Then couleur = 2
        ' This is the last test of the Sub. Each of numbers 1 to 61 has eighteen tests, nine in
        ' each block, and coul61_5b pairs with first-block coul61_6g, both giving 4.
        If couleur1 = "coul61_5b" Then couleur = 4


    End Sub
End Class
