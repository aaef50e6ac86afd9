Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the side key held in chiffre and leaves that side's number in chiffreg, chiffred,
    ''' chiffreh or chiffreb, the one named by the key's last letter. Keys are built like those of
    ''' couleur_triangle: "coul", the piece from 1 to 61, "_", the variant from 1 to 6, then g, d or
    ''' h for variants 2, 4 and 6, or g, d or b for variants 1, 3 and 5, giving 1098 keys. The
    ''' numbers are the ones each tile's own MouseUp handler fixes as chiffre1g, chiffre1d and
    ''' chiffre1h or chiffre1b. A key that is not listed assigns nothing, so the four outputs keep
    ''' whatever they held before the call.
    ''' </summary>
    Public Sub chiffrage()
        ' The numbers follow the layout of the colours. Read a piece's variant 2 in the order g, d,
        ' h as a, b, c: variant 4 is b, c, a and variant 6 is c, a, b; read in the order g, d, b,
        ' variant 1 is c, b, a, variant 3 is a, c, b and variant 5 is b, a, c. Piece 1 has 3, 6, 5.

        If chiffre = "coul1_2g" Then chiffreg = 3
        If chiffre = "coul1_2d" Then chiffred = 6
        If chiffre = "coul1_2h" Then chiffreh = 5

        If chiffre = "coul1_4g" Then chiffreg = 6
        If chiffre = "coul1_4d" Then chiffred = 5
        If chiffre = "coul1_4h" Then chiffreh = 3

        If chiffre = "coul1_6g" Then chiffreg = 5
        If chiffre = "coul1_6d" Then chiffred = 3
        If chiffre = "coul1_6h" Then chiffreh = 6

        If chiffre = "coul2_2g" Then chiffreg = 5
        If chiffre = "coul2_2d" Then chiffred = 2
        If chiffre = "coul2_2h" Then chiffreh = 8

        If chiffre = "coul2_4g" Then chiffreg = 2
        If chiffre = "coul2_4d" Then chiffred = 8
        If chiffre = "coul2_4h" Then chiffreh = 5

        If chiffre = "coul2_6g" Then chiffreg = 8
        If chiffre = "coul2_6d" Then chiffred = 5
        If chiffre = "coul2_6h" Then chiffreh = 2

        If chiffre = "coul3_2g" Then chiffreg = 1
        If chiffre = "coul3_2d" Then chiffred = 6
        If chiffre = "coul3_2h" Then chiffreh = 7

        If chiffre = "coul3_4g" Then chiffreg = 6
        If chiffre = "coul3_4d" Then chiffred = 7
        If chiffre = "coul3_4h" Then chiffreh = 1

        If chiffre = "coul3_6g" Then chiffreg = 7
        If chiffre = "coul3_6d" Then chiffred = 1
        If chiffre = "coul3_6h" Then chiffreh = 6

        If chiffre = "coul4_2g" Then chiffreg = 8
        If chiffre = "coul4_2d" Then chiffred = 6
        If chiffre = "coul4_2h" Then chiffreh = 1

        If chiffre = "coul4_4g" Then chiffreg = 6
        If chiffre = "coul4_4d" Then chiffred = 1
        If chiffre = "coul4_4h" Then chiffreh = 8

        If chiffre = "coul4_6g" Then chiffreg = 1
        If chiffre = "coul4_6d" Then chiffred = 8
        If chiffre = "coul4_6h" Then chiffreh = 6

        If chiffre = "coul5_2g" Then chiffreg = 7
        If chiffre = "coul5_2d" Then chiffred = 6
        If chiffre = "coul5_2h" Then chiffreh = 8

        If chiffre = "coul5_4g" Then chiffreg = 6
        If chiffre = "coul5_4d" Then chiffred = 8
        If chiffre = "coul5_4h" Then chiffreh = 7

        If chiffre = "coul5_6g" Then chiffreg = 8
        If chiffre = "coul5_6d" Then chiffred = 7
        If chiffre = "coul5_6h" Then chiffreh = 6

        If chiffre = "coul6_2g" Then chiffreg = 5
        If chiffre = "coul6_2d" Then chiffred = 8
        If chiffre = "coul6_2h" Then chiffreh = 8

        If chiffre = "coul6_4g" Then chiffreg = 8
        If chiffre = "coul6_4d" Then chiffred = 8
        If chiffre = "coul6_4h" Then chiffreh = 5

        If chiffre = "coul6_6g" Then chiffreg = 8
        If chiffre = "coul6_6d" Then chiffred = 5
        If chiffre = "coul6_6h" Then chiffreh = 8

        If chiffre = "coul7_2g" Then chiffreg = 2
        If chiffre = "coul7_2d" Then chiffred = 5
        If chiffre = "coul7_2h" Then chiffreh = 3

        If chiffre = "coul7_4g" Then chiffreg = 5
        If chiffre = "coul7_4d" Then chiffred = 3
        If chiffre = "coul7_4h" Then chiffreh = 2

        If chiffre = "coul7_6g" Then chiffreg = 3
        If chiffre = "coul7_6d" Then chiffred = 2
        If chiffre = "coul7_6h" Then chiffreh = 5

        If chiffre = "coul8_2g" Then chiffreg = 7
        If chiffre = "coul8_2d" Then chiffred = 2
        If chiffre = "coul8_2h" Then chiffreh = 1

        If chiffre = "coul8_4g" Then chiffreg = 2
        If chiffre = "coul8_4d" Then chiffred = 1
        If chiffre = "coul8_4h" Then chiffreh = 7

        If chiffre = "coul8_6g" Then chiffreg = 1
        If chiffre = "coul8_6d" Then chiffred = 7
        If chiffre = "coul8_6h" Then chiffreh = 2

        If chiffre = "coul9_2g" Then chiffreg = 5
        If chiffre = "coul9_2d" Then chiffred = 9
        If chiffre = "coul9_2h" Then chiffreh = 4

        If chiffre = "coul9_4g" Then chiffreg = 9
        If chiffre = "coul9_4d" Then chiffred = 4
        If chiffre = "coul9_4h" Then chiffreh = 5

        If chiffre = "coul9_6g" Then chiffreg = 4
        If chiffre = "coul9_6d" Then chiffred = 5
        If chiffre = "coul9_6h" Then chiffreh = 9

        If chiffre = "coul10_2g" Then chiffreg = 2
        If chiffre = "coul10_2d" Then chiffred = 7
        If chiffre = "coul10_2h" Then chiffreh = 3

        If chiffre = "coul10_4g" Then chiffreg = 7
        If chiffre = "coul10_4d" Then chiffred = 3
        If chiffre = "coul10_4h" Then chiffreh = 2

        If chiffre = "coul10_6g" Then chiffreg = 3
        If chiffre = "coul10_6d" Then chiffred = 2
        If chiffre = "coul10_6h" Then chiffreh = 7

        If chiffre = "coul11_2g" Then chiffreg = 5
        If chiffre = "coul11_2d" Then chiffred = 8
        If chiffre = "coul11_2h" Then chiffreh = 1

        If chiffre = "coul11_4g" Then chiffreg = 8
        If chiffre = "coul11_4d" Then chiffred = 1
        If chiffre = "coul11_4h" Then chiffreh = 5

        If chiffre = "coul11_6g" Then chiffreg = 1
        If chiffre = "coul11_6d" Then chiffred = 5
        If chiffre = "coul11_6h" Then chiffreh = 8

        If chiffre = "coul12_2g" Then chiffreg = 9
        If chiffre = "coul12_2d" Then chiffred = 3
        If chiffre = "coul12_2h" Then chiffreh = 1

        If chiffre = "coul12_4g" Then chiffreg = 3
        If chiffre = "coul12_4d" Then chiffred = 1
        If chiffre = "coul12_4h" Then chiffreh = 9

        If chiffre = "coul12_6g" Then chiffreg = 1
        If chiffre = "coul12_6d" Then chiffred = 9
        If chiffre = "coul12_6h" Then chiffreh = 3

        If chiffre = "coul13_2g" Then chiffreg = 7
        If chiffre = "coul13_2d" Then chiffred = 9
        If chiffre = "coul13_2h" Then chiffreh = 4

        If chiffre = "coul13_4g" Then chiffreg = 9
        If chiffre = "coul13_4d" Then chiffred = 4
        If chiffre = "coul13_4h" Then chiffreh = 7

        If chiffre = "coul13_6g" Then chiffreg = 4
        If chiffre = "coul13_6d" Then chiffred = 7
        If chiffre = "coul13_6h" Then chiffreh = 9

        If chiffre = "coul14_2g" Then chiffreg = 9
        If chiffre = "coul14_2d" Then chiffred = 6
        If chiffre = "coul14_2h" Then chiffreh = 6

        If chiffre = "coul14_4g" Then chiffreg = 6
        If chiffre = "coul14_4d" Then chiffred = 6
        If chiffre = "coul14_4h" Then chiffreh = 9

        If chiffre = "coul14_6g" Then chiffreg = 6
        If chiffre = "coul14_6d" Then chiffred = 9
        If chiffre = "coul14_6h" Then chiffreh = 6

        If chiffre = "coul15_2g" Then chiffreg = 4
        If chiffre = "coul15_2d" Then chiffred = 5
        If chiffre = "coul15_2h" Then chiffreh = 4

        If chiffre = "coul15_4g" Then chiffreg = 5
        If chiffre = "coul15_4d" Then chiffred = 4
        If chiffre = "coul15_4h" Then chiffreh = 4

        If chiffre = "coul15_6g" Then chiffreg = 4
        If chiffre = "coul15_6d" Then chiffred = 4
        If chiffre = "coul15_6h" Then chiffreh = 5

        If chiffre = "coul16_2g" Then chiffreg = 5
        If chiffre = "coul16_2d" Then chiffred = 8
        If chiffre = "coul16_2h" Then chiffreh = 2

        If chiffre = "coul16_4g" Then chiffreg = 8
        If chiffre = "coul16_4d" Then chiffred = 2
        If chiffre = "coul16_4h" Then chiffreh = 5

        If chiffre = "coul16_6g" Then chiffreg = 2
        If chiffre = "coul16_6d" Then chiffred = 5
        If chiffre = "coul16_6h" Then chiffreh = 8

        If chiffre = "coul17_2g" Then chiffreg = 2
        If chiffre = "coul17_2d" Then chiffred = 5
        If chiffre = "coul17_2h" Then chiffreh = 4

        If chiffre = "coul17_4g" Then chiffreg = 5
        If chiffre = "coul17_4d" Then chiffred = 4
        If chiffre = "coul17_4h" Then chiffreh = 2

        If chiffre = "coul17_6g" Then chiffreg = 4
        If chiffre = "coul17_6d" Then chiffred = 2
        If chiffre = "coul17_6h" Then chiffreh = 5

        If chiffre = "coul18_2g" Then chiffreg = 9
        If chiffre = "coul18_2d" Then chiffred = 9
        If chiffre = "coul18_2h" Then chiffreh = 3

        If chiffre = "coul18_4g" Then chiffreg = 9
        If chiffre = "coul18_4d" Then chiffred = 3
        If chiffre = "coul18_4h" Then chiffreh = 9

        If chiffre = "coul18_6g" Then chiffreg = 3
        If chiffre = "coul18_6d" Then chiffred = 9
        If chiffre = "coul18_6h" Then chiffreh = 9

        If chiffre = "coul19_2g" Then chiffreg = 2
        If chiffre = "coul19_2d" Then chiffred = 2
        If chiffre = "coul19_2h" Then chiffreh = 9

        If chiffre = "coul19_4g" Then chiffreg = 2
        If chiffre = "coul19_4d" Then chiffred = 9
        If chiffre = "coul19_4h" Then chiffreh = 2

        If chiffre = "coul19_6g" Then chiffreg = 9
        If chiffre = "coul19_6d" Then chiffred = 2
        If chiffre = "coul19_6h" Then chiffreh = 2

        If chiffre = "coul20_2g" Then chiffreg = 7
        If chiffre = "coul20_2d" Then chiffred = 7
        If chiffre = "coul20_2h" Then chiffreh = 1

        If chiffre = "coul20_4g" Then chiffreg = 7
        If chiffre = "coul20_4d" Then chiffred = 1
        If chiffre = "coul20_4h" Then chiffreh = 7

        If chiffre = "coul20_6g" Then chiffreg = 1
        If chiffre = "coul20_6d" Then chiffred = 7
        If chiffre = "coul20_6h" Then chiffreh = 7

        If chiffre = "coul21_2g" Then chiffreg = 2
        If chiffre = "coul21_2d" Then chiffred = 7
        If chiffre = "coul21_2h" Then chiffreh = 5

        If chiffre = "coul21_4g" Then chiffreg = 7
        If chiffre = "coul21_4d" Then chiffred = 5
        If chiffre = "coul21_4h" Then chiffreh = 2

        If chiffre = "coul21_6g" Then chiffreg = 5
        If chiffre = "coul21_6d" Then chiffred = 2
        If chiffre = "coul21_6h" Then chiffreh = 7

        If chiffre = "coul22_2g" Then chiffreg = 6
        If chiffre = "coul22_2d" Then chiffred = 2
        If chiffre = "coul22_2h" Then chiffreh = 5

        If chiffre = "coul22_4g" Then chiffreg = 2
        If chiffre = "coul22_4d" Then chiffred = 5
        If chiffre = "coul22_4h" Then chiffreh = 6

        If chiffre = "coul22_6g" Then chiffreg = 5
        If chiffre = "coul22_6d" Then chiffred = 6
        If chiffre = "coul22_6h" Then chiffreh = 2

        If chiffre = "coul23_2g" Then chiffreg = 3
        If chiffre = "coul23_2d" Then chiffred = 8
        If chiffre = "coul23_2h" Then chiffreh = 7

        If chiffre = "coul23_4g" Then chiffreg = 8
        If chiffre = "coul23_4d" Then chiffred = 7
        If chiffre = "coul23_4h" Then chiffreh = 3

        If chiffre = "coul23_6g" Then chiffreg = 7
        If chiffre = "coul23_6d" Then chiffred = 3
        If chiffre = "coul23_6h" Then chiffreh = 8

        If chiffre = "coul24_2g" Then chiffreg = 6
        If chiffre = "coul24_2d" Then chiffred = 9
        If chiffre = "coul24_2h" Then chiffreh = 4

        If chiffre = "coul24_4g" Then chiffreg = 9
        If chiffre = "coul24_4d" Then chiffred = 4
        If chiffre = "coul24_4h" Then chiffreh = 6

        If chiffre = "coul24_6g" Then chiffreg = 4
        If chiffre = "coul24_6d" Then chiffred = 6
        If chiffre = "coul24_6h" Then chiffreh = 9

        If chiffre = "coul25_2g" Then chiffreg = 9
        If chiffre = "coul25_2d" Then chiffred = 4
        If chiffre = "coul25_2h" Then chiffreh = 9

        If chiffre = "coul25_4g" Then chiffreg = 4
        If chiffre = "coul25_4d" Then chiffred = 9
        If chiffre = "coul25_4h" Then chiffreh = 9

        If chiffre = "coul25_6g" Then chiffreg = 9
        If chiffre = "coul25_6d" Then chiffred = 9
        If chiffre = "coul25_6h" Then chiffreh = 4

        If chiffre = "coul26_2g" Then chiffreg = 4
        If chiffre = "coul26_2d" Then chiffred = 5
        If chiffre = "coul26_2h" Then chiffreh = 8

        If chiffre = "coul26_4g" Then chiffreg = 5
        If chiffre = "coul26_4d" Then chiffred = 8
        If chiffre = "coul26_4h" Then chiffreh = 4

        If chiffre = "coul26_6g" Then chiffreg = 8
        If chiffre = "coul26_6d" Then chiffred = 4
        If chiffre = "coul26_6h" Then chiffreh = 5

        If chiffre = "coul27_2g" Then chiffreg = 7
        If chiffre = "coul27_2d" Then chiffred = 4
        If chiffre = "coul27_2h" Then chiffreh = 5

        If chiffre = "coul27_4g" Then chiffreg = 4
        If chiffre = "coul27_4d" Then chiffred = 5
        If chiffre = "coul27_4h" Then chiffreh = 7

        If chiffre = "coul27_6g" Then chiffreg = 5
        If chiffre = "coul27_6d" Then chiffred = 7
        If chiffre = "coul27_6h" Then chiffreh = 4

        If chiffre = "coul28_2g" Then chiffreg = 8
        If chiffre = "coul28_2d" Then chiffred = 1
        If chiffre = "coul28_2h" Then chiffreh = 7

        If chiffre = "coul28_4g" Then chiffreg = 1
        If chiffre = "coul28_4d" Then chiffred = 7
        If chiffre = "coul28_4h" Then chiffreh = 8

        If chiffre = "coul28_6g" Then chiffreg = 7
        If chiffre = "coul28_6d" Then chiffred = 8
        If chiffre = "coul28_6h" Then chiffreh = 1

        If chiffre = "coul29_2g" Then chiffreg = 3
        If chiffre = "coul29_2d" Then chiffred = 3
        If chiffre = "coul29_2h" Then chiffreh = 7

        If chiffre = "coul29_4g" Then chiffreg = 3
        If chiffre = "coul29_4d" Then chiffred = 7
        If chiffre = "coul29_4h" Then chiffreh = 3

        If chiffre = "coul29_6g" Then chiffreg = 7
        If chiffre = "coul29_6d" Then chiffred = 3
        If chiffre = "coul29_6h" Then chiffreh = 3

        If chiffre = "coul30_2g" Then chiffreg = 4
        If chiffre = "coul30_2d" Then chiffred = 1
        If chiffre = "coul30_2h" Then chiffreh = 9

        If chiffre = "coul30_4g" Then chiffreg = 1
        If chiffre = "coul30_4d" Then chiffred = 9
        If chiffre = "coul30_4h" Then chiffreh = 4

        If chiffre = "coul30_6g" Then chiffreg = 9
        If chiffre = "coul30_6d" Then chiffred = 4
        If chiffre = "coul30_6h" Then chiffreh = 1

        If chiffre = "coul31_2g" Then chiffreg = 8
        If chiffre = "coul31_2d" Then chiffred = 2
        If chiffre = "coul31_2h" Then chiffreh = 2

        If chiffre = "coul31_4g" Then chiffreg = 2
        If chiffre = "coul31_4d" Then chiffred = 2
        If chiffre = "coul31_4h" Then chiffreh = 8

        If chiffre = "coul31_6g" Then chiffreg = 2
        If chiffre = "coul31_6d" Then chiffred = 8
        If chiffre = "coul31_6h" Then chiffreh = 2

        If chiffre = "coul32_2g" Then chiffreg = 1
        If chiffre = "coul32_2d" Then chiffred = 1
        If chiffre = "coul32_2h" Then chiffreh = 1

        If chiffre = "coul32_4g" Then chiffreg = 1
        If chiffre = "coul32_4d" Then chiffred = 1
        If chiffre = "coul32_4h" Then chiffreh = 1

        If chiffre = "coul32_6g" Then chiffreg = 1
        If chiffre = "coul32_6d" Then chiffred = 1
        If chiffre = "coul32_6h" Then chiffreh = 1

        If chiffre = "coul33_2g" Then chiffreg = 9
        If chiffre = "coul33_2d" Then chiffred = 6
        If chiffre = "coul33_2h" Then chiffreh = 9

        If chiffre = "coul33_4g" Then chiffreg = 6
        If chiffre = "coul33_4d" Then chiffred = 9
        If chiffre = "coul33_4h" Then chiffreh = 9

        If chiffre = "coul33_6g" Then chiffreg = 9
        If chiffre = "coul33_6d" Then chiffred = 9
        If chiffre = "coul33_6h" Then chiffreh = 6

        If chiffre = "coul34_2g" Then chiffreg = 2
        If chiffre = "coul34_2d" Then chiffred = 3
        If chiffre = "coul34_2h" Then chiffreh = 8

        If chiffre = "coul34_4g" Then chiffreg = 3
        If chiffre = "coul34_4d" Then chiffred = 8
        If chiffre = "coul34_4h" Then chiffreh = 2

        If chiffre = "coul34_6g" Then chiffreg = 8
        If chiffre = "coul34_6d" Then chiffred = 2
        If chiffre = "coul34_6h" Then chiffreh = 3

        If chiffre = "coul35_2g" Then chiffreg = 9
        If chiffre = "coul35_2d" Then chiffred = 3
        If chiffre = "coul35_2h" Then chiffreh = 4

        If chiffre = "coul35_4g" Then chiffreg = 3
        If chiffre = "coul35_4d" Then chiffred = 4
        If chiffre = "coul35_4h" Then chiffreh = 9

        If chiffre = "coul35_6g" Then chiffreg = 4
        If chiffre = "coul35_6d" Then chiffred = 9
        If chiffre = "coul35_6h" Then chiffreh = 3

        If chiffre = "coul36_2g" Then chiffreg = 6
        If chiffre = "coul36_2d" Then chiffred = 6
        If chiffre = "coul36_2h" Then chiffreh = 3

        If chiffre = "coul36_4g" Then chiffreg = 6
        If chiffre = "coul36_4d" Then chiffred = 3
        If chiffre = "coul36_4h" Then chiffreh = 6

        If chiffre = "coul36_6g" Then chiffreg = 3
        If chiffre = "coul36_6d" Then chiffred = 6
        If chiffre = "coul36_6h" Then chiffreh = 6

        If chiffre = "coul37_2g" Then chiffreg = 1
        If chiffre = "coul37_2d" Then chiffred = 4
        If chiffre = "coul37_2h" Then chiffreh = 7

        If chiffre = "coul37_4g" Then chiffreg = 4
        If chiffre = "coul37_4d" Then chiffred = 7
        If chiffre = "coul37_4h" Then chiffreh = 1

        If chiffre = "coul37_6g" Then chiffreg = 7
        If chiffre = "coul37_6d" Then chiffred = 1
        If chiffre = "coul37_6h" Then chiffreh = 4

        If chiffre = "coul38_2g" Then chiffreg = 8
        If chiffre = "coul38_2d" Then chiffred = 4
        If chiffre = "coul38_2h" Then chiffreh = 9

        If chiffre = "coul38_4g" Then chiffreg = 4
        If chiffre = "coul38_4d" Then chiffred = 9
        If chiffre = "coul38_4h" Then chiffreh = 8

        If chiffre = "coul38_6g" Then chiffreg = 9
        If chiffre = "coul38_6d" Then chiffred = 8
        If chiffre = "coul38_6h" Then chiffreh = 4

        If chiffre = "coul39_2g" Then chiffreg = 3
        If chiffre = "coul39_2d" Then chiffred = 9
        If chiffre = "coul39_2h" Then chiffreh = 6

        If chiffre = "coul39_4g" Then chiffreg = 9
        If chiffre = "coul39_4d" Then chiffred = 6
        If chiffre = "coul39_4h" Then chiffreh = 3

        If chiffre = "coul39_6g" Then chiffreg = 6
        If chiffre = "coul39_6d" Then chiffred = 3
        If chiffre = "coul39_6h" Then chiffreh = 9

        If chiffre = "coul40_2g" Then chiffreg = 8
        If chiffre = "coul40_2d" Then chiffred = 7
        If chiffre = "coul40_2h" Then chiffreh = 8

        If chiffre = "coul40_4g" Then chiffreg = 7
        If chiffre = "coul40_4d" Then chiffred = 8
        If chiffre = "coul40_4h" Then chiffreh = 8

        If chiffre = "coul40_6g" Then chiffreg = 8
        If chiffre = "coul40_6d" Then chiffred = 8
        If chiffre = "coul40_6h" Then chiffreh = 7

        If chiffre = "coul41_2g" Then chiffreg = 1
        If chiffre = "coul41_2d" Then chiffred = 5
        If chiffre = "coul41_2h" Then chiffreh = 1

        If chiffre = "coul41_4g" Then chiffreg = 5
        If chiffre = "coul41_4d" Then chiffred = 1
        If chiffre = "coul41_4h" Then chiffreh = 1

        If chiffre = "coul41_6g" Then chiffreg = 1
        If chiffre = "coul41_6d" Then chiffred = 1
        If chiffre = "coul41_6h" Then chiffreh = 5

        If chiffre = "coul42_2g" Then chiffreg = 7
        If chiffre = "coul42_2d" Then chiffred = 7
        If chiffre = "coul42_2h" Then chiffreh = 3

        If chiffre = "coul42_4g" Then chiffreg = 7
        If chiffre = "coul42_4d" Then chiffred = 3
        If chiffre = "coul42_4h" Then chiffreh = 7

        If chiffre = "coul42_6g" Then chiffreg = 3
        If chiffre = "coul42_6d" Then chiffred = 7
        If chiffre = "coul42_6h" Then chiffreh = 7

        If chiffre = "coul43_2g" Then chiffreg = 3
        If chiffre = "coul43_2d" Then chiffred = 4
        If chiffre = "coul43_2h" Then chiffreh = 3

        If chiffre = "coul43_4g" Then chiffreg = 4
        If chiffre = "coul43_4d" Then chiffred = 3
        If chiffre = "coul43_4h" Then chiffreh = 3

        If chiffre = "coul43_6g" Then chiffreg = 3
        If chiffre = "coul43_6d" Then chiffred = 3
        If chiffre = "coul43_6h" Then chiffreh = 4

        If chiffre = "coul44_2g" Then chiffreg = 6
        If chiffre = "coul44_2d" Then chiffred = 3
        If chiffre = "coul44_2h" Then chiffreh = 2

        If chiffre = "coul44_4g" Then chiffreg = 3
        If chiffre = "coul44_4d" Then chiffred = 2
        If chiffre = "coul44_4h" Then chiffreh = 6

        If chiffre = "coul44_6g" Then chiffreg = 2
        If chiffre = "coul44_6d" Then chiffred = 6
        If chiffre = "coul44_6h" Then chiffreh = 3

        If chiffre = "coul45_2g" Then chiffreg = 2
        If chiffre = "coul45_2d" Then chiffred = 8
        If chiffre = "coul45_2h" Then chiffreh = 2

        If chiffre = "coul45_4g" Then chiffreg = 8
        If chiffre = "coul45_4d" Then chiffred = 2
        If chiffre = "coul45_4h" Then chiffreh = 2

        If chiffre = "coul45_6g" Then chiffreg = 2
        If chiffre = "coul45_6d" Then chiffred = 2
        If chiffre = "coul45_6h" Then chiffreh = 8

        If chiffre = "coul46_2g" Then chiffreg = 3
        If chiffre = "coul46_2d" Then chiffred = 6
        If chiffre = "coul46_2h" Then chiffreh = 2

        If chiffre = "coul46_4g" Then chiffreg = 6
        If chiffre = "coul46_4d" Then chiffred = 2
        If chiffre = "coul46_4h" Then chiffreh = 3

        If chiffre = "coul46_6g" Then chiffreg = 2
        If chiffre = "coul46_6d" Then chiffred = 3
        If chiffre = "coul46_6h" Then chiffreh = 6

        If chiffre = "coul47_2g" Then chiffreg = 7
        If chiffre = "coul47_2d" Then chiffred = 3
        If chiffre = "coul47_2h" Then chiffreh = 2

        If chiffre = "coul47_4g" Then chiffreg = 3
        If chiffre = "coul47_4d" Then chiffred = 2
        If chiffre = "coul47_4h" Then chiffreh = 7

        If chiffre = "coul47_6g" Then chiffreg = 2
        If chiffre = "coul47_6d" Then chiffred = 7
        If chiffre = "coul47_6h" Then chiffreh = 3

        If chiffre = "coul48_2g" Then chiffreg = 4
        If chiffre = "coul48_2d" Then chiffred = 7
        If chiffre = "coul48_2h" Then chiffreh = 2

        If chiffre = "coul48_4g" Then chiffreg = 7
        If chiffre = "coul48_4d" Then chiffred = 2
        If chiffre = "coul48_4h" Then chiffreh = 4

        If chiffre = "coul48_6g" Then chiffreg = 2
        If chiffre = "coul48_6d" Then chiffred = 4
        If chiffre = "coul48_6h" Then chiffreh = 7

        If chiffre = "coul49_2g" Then chiffreg = 8
        If chiffre = "coul49_2d" Then chiffred = 1
        If chiffre = "coul49_2h" Then chiffreh = 2

        If chiffre = "coul49_4g" Then chiffreg = 1
        If chiffre = "coul49_4d" Then chiffred = 2
        If chiffre = "coul49_4h" Then chiffreh = 8

        If chiffre = "coul49_6g" Then chiffreg = 2
        If chiffre = "coul49_6d" Then chiffred = 8
        If chiffre = "coul49_6h" Then chiffreh = 1

        If chiffre = "coul50_2g" Then chiffreg = 5
        If chiffre = "coul50_2d" Then chiffred = 6
        If chiffre = "coul50_2h" Then chiffreh = 2

        If chiffre = "coul50_4g" Then chiffreg = 6
        If chiffre = "coul50_4d" Then chiffred = 2
        If chiffre = "coul50_4h" Then chiffreh = 5

        If chiffre = "coul50_6g" Then chiffreg = 2
        If chiffre = "coul50_6d" Then chiffred = 5
        If chiffre = "coul50_6h" Then chiffreh = 6

        If chiffre = "coul51_2g" Then chiffreg = 4
        If chiffre = "coul51_2d" Then chiffred = 5
        If chiffre = "coul51_2h" Then chiffreh = 1

        If chiffre = "coul51_4g" Then chiffreg = 5
        If chiffre = "coul51_4d" Then chiffred = 1
        If chiffre = "coul51_4h" Then chiffreh = 4

        If chiffre = "coul51_6g" Then chiffreg = 1
        If chiffre = "coul51_6d" Then chiffred = 4
        If chiffre = "coul51_6h" Then chiffreh = 5

        If chiffre = "coul52_2g" Then chiffreg = 6
        If chiffre = "coul52_2d" Then chiffred = 4
        If chiffre = "coul52_2h" Then chiffreh = 2

        If chiffre = "coul52_4g" Then chiffreg = 4
        If chiffre = "coul52_4d" Then chiffred = 2
        If chiffre = "coul52_4h" Then chiffreh = 6

        If chiffre = "coul52_6g" Then chiffreg = 2
        If chiffre = "coul52_6d" Then chiffred = 6
        If chiffre = "coul52_6h" Then chiffreh = 4

        If chiffre = "coul53_2g" Then chiffreg = 4
        If chiffre = "coul53_2d" Then chiffred = 1
        If chiffre = "coul53_2h" Then chiffreh = 1

        If chiffre = "coul53_4g" Then chiffreg = 1
        If chiffre = "coul53_4d" Then chiffred = 1
        If chiffre = "coul53_4h" Then chiffreh = 4

        If chiffre = "coul53_6g" Then chiffreg = 1
        If chiffre = "coul53_6d" Then chiffred = 4
        If chiffre = "coul53_6h" Then chiffreh = 1

        If chiffre = "coul54_2g" Then chiffreg = 9
        If chiffre = "coul54_2d" Then chiffred = 3
        If chiffre = "coul54_2h" Then chiffreh = 2

        If chiffre = "coul54_4g" Then chiffreg = 3
        If chiffre = "coul54_4d" Then chiffred = 2
        If chiffre = "coul54_4h" Then chiffreh = 9

        If chiffre = "coul54_6g" Then chiffreg = 2
        If chiffre = "coul54_6d" Then chiffred = 9
        If chiffre = "coul54_6h" Then chiffreh = 3

        If chiffre = "coul55_2g" Then chiffreg = 5
        If chiffre = "coul55_2d" Then chiffred = 8
        If chiffre = "coul55_2h" Then chiffreh = 1

        If chiffre = "coul55_4g" Then chiffreg = 8
        If chiffre = "coul55_4d" Then chiffred = 1
        If chiffre = "coul55_4h" Then chiffreh = 5

        If chiffre = "coul55_6g" Then chiffreg = 1
        If chiffre = "coul55_6d" Then chiffred = 5
        If chiffre = "coul55_6h" Then chiffreh = 8

        If chiffre = "coul56_2g" Then chiffreg = 2
        If chiffre = "coul56_2d" Then chiffred = 4
        If chiffre = "coul56_2h" Then chiffreh = 3

        If chiffre = "coul56_4g" Then chiffreg = 4
        If chiffre = "coul56_4d" Then chiffred = 3
        If chiffre = "coul56_4h" Then chiffreh = 2

        If chiffre = "coul56_6g" Then chiffreg = 3
        If chiffre = "coul56_6d" Then chiffred = 2
        If chiffre = "coul56_6h" Then chiffreh = 4

        If chiffre = "coul57_2g" Then chiffreg = 3
        If chiffre = "coul57_2d" Then chiffred = 6
        If chiffre = "coul57_2h" Then chiffreh = 1

        If chiffre = "coul57_4g" Then chiffreg = 6
        If chiffre = "coul57_4d" Then chiffred = 1
        If chiffre = "coul57_4h" Then chiffreh = 3

        If chiffre = "coul57_6g" Then chiffreg = 1
        If chiffre = "coul57_6d" Then chiffred = 3
        If chiffre = "coul57_6h" Then chiffreh = 6

        If chiffre = "coul58_2g" Then chiffreg = 1
        If chiffre = "coul58_2d" Then chiffred = 8
        If chiffre = "coul58_2h" Then chiffreh = 1

        If chiffre = "coul58_4g" Then chiffreg = 8
        If chiffre = "coul58_4d" Then chiffred = 1
        If chiffre = "coul58_4h" Then chiffreh = 1

        If chiffre = "coul58_6g" Then chiffreg = 1
        If chiffre = "coul58_6d" Then chiffred = 1
        If chiffre = "coul58_6h" Then chiffreh = 8

        If chiffre = "coul59_2g" Then chiffreg = 9
        If chiffre = "coul59_2d" Then chiffred = 3
        If chiffre = "coul59_2h" Then chiffreh = 1

        If chiffre = "coul59_4g" Then chiffreg = 3
        If chiffre = "coul59_4d" Then chiffred = 1
        If chiffre = "coul59_4h" Then chiffreh = 9

        If chiffre = "coul59_6g" Then chiffreg = 1
        If chiffre = "coul59_6d" Then chiffred = 9
        If chiffre = "coul59_6h" Then chiffreh = 3

        If chiffre = "coul60_2g" Then chiffreg = 5
        If chiffre = "coul60_2d" Then chiffred = 7
        If chiffre = "coul60_2h" Then chiffreh = 2

        If chiffre = "coul60_4g" Then chiffreg = 7
        If chiffre = "coul60_4d" Then chiffred = 2
        If chiffre = "coul60_4h" Then chiffreh = 5

        If chiffre = "coul60_6g" Then chiffreg = 2
        If chiffre = "coul60_6d" Then chiffred = 5
        If chiffre = "coul60_6h" Then chiffreh = 7

        If chiffre = "coul61_2g" Then chiffreg = 5
        If chiffre = "coul61_2d" Then chiffred = 6
        If chiffre = "coul61_2h" Then chiffreh = 1

        If chiffre = "coul61_4g" Then chiffreg = 6
        If chiffre = "coul61_4d" Then chiffred = 1
        If chiffre = "coul61_4h" Then chiffreh = 5

        If chiffre = "coul61_6g" Then chiffreg = 1
        If chiffre = "coul61_6d" Then chiffred = 5
        If chiffre = "coul61_6h" Then chiffreh = 6

        If chiffre = "coul1_1g" Then chiffreg = 5
        If chiffre = "coul1_1d" Then chiffred = 6
        If chiffre = "coul1_1b" Then chiffreb = 3

        If chiffre = "coul1_3g" Then chiffreg = 3
        If chiffre = "coul1_3d" Then chiffred = 5
        If chiffre = "coul1_3b" Then chiffreb = 6

        If chiffre = "coul1_5g" Then chiffreg = 6
        If chiffre = "coul1_5d" Then chiffred = 3
        If chiffre = "coul1_5b" Then chiffreb = 5

        If chiffre = "coul2_1g" Then chiffreg = 8
        If chiffre = "coul2_1d" Then chiffred = 2
        If chiffre = "coul2_1b" Then chiffreb = 5

        If chiffre = "coul2_3g" Then chiffreg = 5
        If chiffre = "coul2_3d" Then chiffred = 8
        If chiffre = "coul2_3b" Then chiffreb = 2

        If chiffre = "coul2_5g" Then chiffreg = 2
        If chiffre = "coul2_5d" Then chiffred = 5
        If chiffre = "coul2_5b" Then chiffreb = 8

        If chiffre = "coul3_1g" Then chiffreg = 7
        If chiffre = "coul3_1d" Then chiffred = 6
        If chiffre = "coul3_1b" Then chiffreb = 1

        If chiffre = "coul3_3g" Then chiffreg = 1
        If chiffre = "coul3_3d" Then chiffred = 7
        If chiffre = "coul3_3b" Then chiffreb = 6

        If chiffre = "coul3_5g" Then chiffreg = 6
        If chiffre = "coul3_5d" Then chiffred = 1
        If chiffre = "coul3_5b" Then chiffreb = 7

        If chiffre = "coul4_1g" Then chiffreg = 1
        If chiffre = "coul4_1d" Then chiffred = 6
        If chiffre = "coul4_1b" Then chiffreb = 8

        If chiffre = "coul4_3g" Then chiffreg = 8
        If chiffre = "coul4_3d" Then chiffred = 1
        If chiffre = "coul4_3b" Then chiffreb = 6

        If chiffre = "coul4_5g" Then chiffreg = 6
        If chiffre = "coul4_5d" Then chiffred = 8
        If chiffre = "coul4_5b" Then chiffreb = 1

        If chiffre = "coul5_1g" Then chiffreg = 8
        If chiffre = "coul5_1d" Then chiffred = 6
        If chiffre = "coul5_1b" Then chiffreb = 7

        If chiffre = "coul5_3g" Then chiffreg = 7
        If chiffre = "coul5_3d" Then chiffred = 8
        If chiffre = "coul5_3b" Then chiffreb = 6

        If chiffre = "coul5_5g" Then chiffreg = 6
        If chiffre = "coul5_5d" Then chiffred = 7
        If chiffre = "coul5_5b" Then chiffreb = 8

        If chiffre = "coul6_1g" Then chiffreg = 8
        If chiffre = "coul6_1d" Then chiffred = 8
        If chiffre = "coul6_1b" Then chiffreb = 5

        If chiffre = "coul6_3g" Then chiffreg = 5
        If chiffre = "coul6_3d" Then chiffred = 8
        If chiffre = "coul6_3b" Then chiffreb = 8

        If chiffre = "coul6_5g" Then chiffreg = 8
        If chiffre = "coul6_5d" Then chiffred = 5
        If chiffre = "coul6_5b" Then chiffreb = 8

        If chiffre = "coul7_1g" Then chiffreg = 3
        If chiffre = "coul7_1d" Then chiffred = 5
        If chiffre = "coul7_1b" Then chiffreb = 2

        If chiffre = "coul7_3g" Then chiffreg = 2
        If chiffre = "coul7_3d" Then chiffred = 3
        If chiffre = "coul7_3b" Then chiffreb = 5

        If chiffre = "coul7_5g" Then chiffreg = 5
        If chiffre = "coul7_5d" Then chiffred = 2
        If chiffre = "coul7_5b" Then chiffreb = 3

        If chiffre = "coul8_1g" Then chiffreg = 1
        If chiffre = "coul8_1d" Then chiffred = 2
        If chiffre = "coul8_1b" Then chiffreb = 7

        If chiffre = "coul8_3g" Then chiffreg = 7
        If chiffre = "coul8_3d" Then chiffred = 1
        If chiffre = "coul8_3b" Then chiffreb = 2

        If chiffre = "coul8_5g" Then chiffreg = 2
        If chiffre = "coul8_5d" Then chiffred = 7
        If chiffre = "coul8_5b" Then chiffreb = 1

        If chiffre = "coul9_1g" Then chiffreg = 4
        If chiffre = "coul9_1d" Then chiffred = 9
        If chiffre = "coul9_1b" Then chiffreb = 5

        If chiffre = "coul9_3g" Then chiffreg = 5
        If chiffre = "coul9_3d" Then chiffred = 4
        If chiffre = "coul9_3b" Then chiffreb = 9

        If chiffre = "coul9_5g" Then chiffreg = 9
        If chiffre = "coul9_5d" Then chiffred = 5
        If chiffre = "coul9_5b" Then chiffreb = 4

        If chiffre = "coul10_1g" Then chiffreg = 3
        If chiffre = "coul10_1d" Then chiffred = 7
        If chiffre = "coul10_1b" Then chiffreb = 2

        If chiffre = "coul10_3g" Then chiffreg = 2
        If chiffre = "coul10_3d" Then chiffred = 3
        If chiffre = "coul10_3b" Then chiffreb = 7

        If chiffre = "coul10_5g" Then chiffreg = 7
        If chiffre = "coul10_5d" Then chiffred = 2
        If chiffre = "coul10_5b" Then chiffreb = 3

        If chiffre = "coul11_1g" Then chiffreg = 1
        If chiffre = "coul11_1d" Then chiffred = 8
        If chiffre = "coul11_1b" Then chiffreb = 5

        If chiffre = "coul11_3g" Then chiffreg = 5
        If chiffre = "coul11_3d" Then chiffred = 1
        If chiffre = "coul11_3b" Then chiffreb = 8

        If chiffre = "coul11_5g" Then chiffreg = 8
        If chiffre = "coul11_5d" Then chiffred = 5
        If chiffre = "coul11_5b" Then chiffreb = 1

        If chiffre = "coul12_1g" Then chiffreg = 1
        If chiffre = "coul12_1d" Then chiffred = 3
        If chiffre = "coul12_1b" Then chiffreb = 9

        If chiffre = "coul12_3g" Then chiffreg = 9
        If chiffre = "coul12_3d" Then chiffred = 1
        If chiffre = "coul12_3b" Then chiffreb = 3

        If chiffre = "coul12_5g" Then chiffreg = 3
        If chiffre = "coul12_5d" Then chiffred = 9
        If chiffre = "coul12_5b" Then chiffreb = 1

        If chiffre = "coul13_1g" Then chiffreg = 4
        If chiffre = "coul13_1d" Then chiffred = 9
        If chiffre = "coul13_1b" Then chiffreb = 7

        If chiffre = "coul13_3g" Then chiffreg = 7
        If chiffre = "coul13_3d" Then chiffred = 4
        If chiffre = "coul13_3b" Then chiffreb = 9

        If chiffre = "coul13_5g" Then chiffreg = 9
        If chiffre = "coul13_5d" Then chiffred = 7
        If chiffre = "coul13_5b" Then chiffreb = 4

        If chiffre = "coul14_1g" Then chiffreg = 6
        If chiffre = "coul14_1d" Then chiffred = 6
        If chiffre = "coul14_1b" Then chiffreb = 9

        If chiffre = "coul14_3g" Then chiffreg = 9
        If chiffre = "coul14_3d" Then chiffred = 6
        If chiffre = "coul14_3b" Then chiffreb = 6

        If chiffre = "coul14_5g" Then chiffreg = 6
        If chiffre = "coul14_5d" Then chiffred = 9
        If chiffre = "coul14_5b" Then chiffreb = 6

        If chiffre = "coul15_1g" Then chiffreg = 4
        If chiffre = "coul15_1d" Then chiffred = 5
        If chiffre = "coul15_1b" Then chiffreb = 4

        If chiffre = "coul15_3g" Then chiffreg = 4
        If chiffre = "coul15_3d" Then chiffred = 4
        If chiffre = "coul15_3b" Then chiffreb = 5

        If chiffre = "coul15_5g" Then chiffreg = 5
        If chiffre = "coul15_5d" Then chiffred = 4
        If chiffre = "coul15_5b" Then chiffreb = 4

        If chiffre = "coul16_1g" Then chiffreg = 2
        If chiffre = "coul16_1d" Then chiffred = 8
        If chiffre = "coul16_1b" Then chiffreb = 5

        If chiffre = "coul16_3g" Then chiffreg = 5
        If chiffre = "coul16_3d" Then chiffred = 2
        If chiffre = "coul16_3b" Then chiffreb = 8

        If chiffre = "coul16_5g" Then chiffreg = 8
        If chiffre = "coul16_5d" Then chiffred = 5
        If chiffre = "coul16_5b" Then chiffreb = 2

        If chiffre = "coul17_1g" Then chiffreg = 4
        If chiffre = "coul17_1d" Then chiffred = 5
        If chiffre = "coul17_1b" Then chiffreb = 2

        If chiffre = "coul17_3g" Then chiffreg = 2
        If chiffre = "coul17_3d" Then chiffred = 4
        If chiffre = "coul17_3b" Then chiffreb = 5

        If chiffre = "coul17_5g" Then chiffreg = 5
        If chiffre = "coul17_5d" Then chiffred = 2
        If chiffre = "coul17_5b" Then chiffreb = 4

        If chiffre = "coul18_1g" Then chiffreg = 3
        If chiffre = "coul18_1d" Then chiffred = 9
        If chiffre = "coul18_1b" Then chiffreb = 9

        If chiffre = "coul18_3g" Then chiffreg = 9
        If chiffre = "coul18_3d" Then chiffred = 3
        If chiffre = "coul18_3b" Then chiffreb = 9

        If chiffre = "coul18_5g" Then chiffreg = 9
        If chiffre = "coul18_5d" Then chiffred = 9
        If chiffre = "coul18_5b" Then chiffreb = 3

        If chiffre = "coul19_1g" Then chiffreg = 9
        If chiffre = "coul19_1d" Then chiffred = 2
        If chiffre = "coul19_1b" Then chiffreb = 2

        If chiffre = "coul19_3g" Then chiffreg = 2
        If chiffre = "coul19_3d" Then chiffred = 9
        If chiffre = "coul19_3b" Then chiffreb = 2

        If chiffre = "coul19_5g" Then chiffreg = 2
        If chiffre = "coul19_5d" Then chiffred = 2
        If chiffre = "coul19_5b" Then chiffreb = 9

        If chiffre = "coul20_1g" Then chiffreg = 1
        If chiffre = "coul20_1d" Then chiffred = 7
        If chiffre = "coul20_1b" Then chiffreb = 7

        If chiffre = "coul20_3g" Then chiffreg = 7
        If chiffre = "coul20_3d" Then chiffred = 1
        If chiffre = "coul20_3b" Then chiffreb = 7

        If chiffre = "coul20_5g" Then chiffreg = 7
        If chiffre = "coul20_5d" Then chiffred = 7
        If chiffre = "coul20_5b" Then chiffreb = 1

        If chiffre = "coul21_1g" Then chiffreg = 5
        If chiffre = "coul21_1d" Then chiffred = 7
        If chiffre = "coul21_1b" Then chiffreb = 2

        If chiffre = "coul21_3g" Then chiffreg = 2
        If chiffre = "coul21_3d" Then chiffred = 5
        If chiffre = "coul21_3b" Then chiffreb = 7

        If chiffre = "coul21_5g" Then chiffreg = 7
        If chiffre = "coul21_5d" Then chiffred = 2
        If chiffre = "coul21_5b" Then chiffreb = 5

        If chiffre = "coul22_1g" Then chiffreg = 5
        If chiffre = "coul22_1d" Then chiffred = 2
        If chiffre = "coul22_1b" Then chiffreb = 6

        If chiffre = "coul22_3g" Then chiffreg = 6
        If chiffre = "coul22_3d" Then chiffred = 5
        If chiffre = "coul22_3b" Then chiffreb = 2

        If chiffre = "coul22_5g" Then chiffreg = 2
        If chiffre = "coul22_5d" Then chiffred = 6
        If chiffre = "coul22_5b" Then chiffreb = 5

        If chiffre = "coul23_1g" Then chiffreg = 7
        If chiffre = "coul23_1d" Then chiffred = 8
        If chiffre = "coul23_1b" Then chiffreb = 3

        If chiffre = "coul23_3g" Then chiffreg = 3
        If chiffre = "coul23_3d" Then chiffred = 7
        If chiffre = "coul23_3b" Then chiffreb = 8

        If chiffre = "coul23_5g" Then chiffreg = 8
        If chiffre = "coul23_5d" Then chiffred = 3
        If chiffre = "coul23_5b" Then chiffreb = 7

        If chiffre = "coul24_1g" Then chiffreg = 4
        If chiffre = "coul24_1d" Then chiffred = 9
        If chiffre = "coul24_1b" Then chiffreb = 6

        If chiffre = "coul24_3g" Then chiffreg = 6
        If chiffre = "coul24_3d" Then chiffred = 4
        If chiffre = "coul24_3b" Then chiffreb = 9

        If chiffre = "coul24_5g" Then chiffreg = 9
        If chiffre = "coul24_5d" Then chiffred = 6
        If chiffre = "coul24_5b" Then chiffreb = 4

        If chiffre = "coul25_1g" Then chiffreg = 9
        If chiffre = "coul25_1d" Then chiffred = 4
        If chiffre = "coul25_1b" Then chiffreb = 9

        If chiffre = "coul25_3g" Then chiffreg = 9
        If chiffre = "coul25_3d" Then chiffred = 9
        If chiffre = "coul25_3b" Then chiffreb = 4

        If chiffre = "coul25_5g" Then chiffreg = 4
        If chiffre = "coul25_5d" Then chiffred = 9
        If chiffre = "coul25_5b" Then chiffreb = 9

        If chiffre = "coul26_1g" Then chiffreg = 8
        If chiffre = "coul26_1d" Then chiffred = 5
        If chiffre = "coul26_1b" Then chiffreb = 4

        If chiffre = "coul26_3g" Then chiffreg = 4
        If chiffre = "coul26_3d" Then chiffred = 8
        If chiffre = "coul26_3b" Then chiffreb = 5

        If chiffre = "coul26_5g" Then chiffreg = 5
        If chiffre = "coul26_5d" Then chiffred = 4
        If chiffre = "coul26_5b" Then chiffreb = 8

        If chiffre = "coul27_1g" Then chiffreg = 5
        If chiffre = "coul27_1d" Then chiffred = 4
        If chiffre = "coul27_1b" Then chiffreb = 7

        If chiffre = "coul27_3g" Then chiffreg = 7
        If chiffre = "coul27_3d" Then chiffred = 5
        If chiffre = "coul27_3b" Then chiffreb = 4

        If chiffre = "coul27_5g" Then chiffreg = 4
        If chiffre = "coul27_5d" Then chiffred = 7
        If chiffre = "coul27_5b" Then chiffreb = 5

        If chiffre = "coul28_1g" Then chiffreg = 7
        If chiffre = "coul28_1d" Then chiffred = 1
        If chiffre = "coul28_1b" Then chiffreb = 8

        If chiffre = "coul28_3g" Then chiffreg = 8
        If chiffre = "coul28_3d" Then chiffred = 7
        If chiffre = "coul28_3b" Then chiffreb = 1

        If chiffre = "coul28_5g" Then chiffreg = 1
        If chiffre = "coul28_5d" Then chiffred = 8
        If chiffre = "coul28_5b" Then chiffreb = 7

        If chiffre = "coul29_1g" Then chiffreg = 7
        If chiffre = "coul29_1d" Then chiffred = 3
        If chiffre = "coul29_1b" Then chiffreb = 3

        If chiffre = "coul29_3g" Then chiffreg = 3
        If chiffre = "coul29_3d" Then chiffred = 7
        If chiffre = "coul29_3b" Then chiffreb = 3

        If chiffre = "coul29_5g" Then chiffreg = 3
        If chiffre = "coul29_5d" Then chiffred = 3
        If chiffre = "coul29_5b" Then chiffreb = 7

        If chiffre = "coul30_1g" Then chiffreg = 9
        If chiffre = "coul30_1d" Then chiffred = 1
        If chiffre = "coul30_1b" Then chiffreb = 4

        If chiffre = "coul30_3g" Then chiffreg = 4
        If chiffre = "coul30_3d" Then chiffred = 9
        If chiffre = "coul30_3b" Then chiffreb = 1

        If chiffre = "coul30_5g" Then chiffreg = 1
        If chiffre = "coul30_5d" Then chiffred = 4
        If chiffre = "coul30_5b" Then chiffreb = 9

        If chiffre = "coul31_1g" Then chiffreg = 2
        If chiffre = "coul31_1d" Then chiffred = 2
        If chiffre = "coul31_1b" Then chiffreb = 8

        If chiffre = "coul31_3g" Then chiffreg = 8
        If chiffre = "coul31_3d" Then chiffred = 2
        If chiffre = "coul31_3b" Then chiffreb = 2

        If chiffre = "coul31_5g" Then chiffreg = 2
        If chiffre = "coul31_5d" Then chiffred = 8
        If chiffre = "coul31_5b" Then chiffreb = 2

        If chiffre = "coul32_1g" Then chiffreg = 1
        If chiffre = "coul32_1d" Then chiffred = 1
        If chiffre = "coul32_1b" Then chiffreb = 1

        If chiffre = "coul32_3g" Then chiffreg = 1
        If chiffre = "coul32_3d" Then chiffred = 1
        If chiffre = "coul32_3b" Then chiffreb = 1

        If chiffre = "coul32_5g" Then chiffreg = 1
        If chiffre = "coul32_5d" Then chiffred = 1
        If chiffre = "coul32_5b" Then chiffreb = 1

        If chiffre = "coul33_1g" Then chiffreg = 9
        If chiffre = "coul33_1d" Then chiffred = 6
        If chiffre = "coul33_1b" Then chiffreb = 9

        If chiffre = "coul33_3g" Then chiffreg = 9
        If chiffre = "coul33_3d" Then chiffred = 9
        If chiffre = "coul33_3b" Then chiffreb = 6

        If chiffre = "coul33_5g" Then chiffreg = 6
        If chiffre = "coul33_5d" Then chiffred = 9
        If chiffre = "coul33_5b" Then chiffreb = 9

        If chiffre = "coul34_1g" Then chiffreg = 8
        If chiffre = "coul34_1d" Then chiffred = 3
        If chiffre = "coul34_1b" Then chiffreb = 2

        If chiffre = "coul34_3g" Then chiffreg = 2
        If chiffre = "coul34_3d" Then chiffred = 8
        If chiffre = "coul34_3b" Then chiffreb = 3

        If chiffre = "coul34_5g" Then chiffreg = 3
        If chiffre = "coul34_5d" Then chiffred = 2
        If chiffre = "coul34_5b" Then chiffreb = 8

        If chiffre = "coul35_1g" Then chiffreg = 4
        If chiffre = "coul35_1d" Then chiffred = 3
        If chiffre = "coul35_1b" Then chiffreb = 9

        If chiffre = "coul35_3g" Then chiffreg = 9
        If chiffre = "coul35_3d" Then chiffred = 4
        If chiffre = "coul35_3b" Then chiffreb = 3

        If chiffre = "coul35_5g" Then chiffreg = 3
        If chiffre = "coul35_5d" Then chiffred = 9
        If chiffre = "coul35_5b" Then chiffreb = 4

        If chiffre = "coul36_1g" Then chiffreg = 3
        If chiffre = "coul36_1d" Then chiffred = 6
        If chiffre = "coul36_1b" Then chiffreb = 6

        If chiffre = "coul36_3g" Then chiffreg = 6
        If chiffre = "coul36_3d" Then chiffred = 3
        If chiffre = "coul36_3b" Then chiffreb = 6

        If chiffre = "coul36_5g" Then chiffreg = 6
        If chiffre = "coul36_5d" Then chiffred = 6
        If chiffre = "coul36_5b" Then chiffreb = 3

        If chiffre = "coul37_1g" Then chiffreg = 7
        If chiffre = "coul37_1d" Then chiffred = 4
        If chiffre = "coul37_1b" Then chiffreb = 1

        If chiffre = "coul37_3g" Then chiffreg = 1
        If chiffre = "coul37_3d" Then chiffred = 7
        If chiffre = "coul37_3b" Then chiffreb = 4

        If chiffre = "coul37_5g" Then chiffreg = 4
        If chiffre = "coul37_5d" Then chiffred = 1
        If chiffre = "coul37_5b" Then chiffreb = 7

        If chiffre = "coul38_1g" Then chiffreg = 9
        If chiffre = "coul38_1d" Then chiffred = 4
        If chiffre = "coul38_1b" Then chiffreb = 8

        If chiffre = "coul38_3g" Then chiffreg = 8
        If chiffre = "coul38_3d" Then chiffred = 9
        If chiffre = "coul38_3b" Then chiffreb = 4

        If chiffre = "coul38_5g" Then chiffreg = 4
        If chiffre = "coul38_5d" Then chiffred = 8
        If chiffre = "coul38_5b" Then chiffreb = 9

        If chiffre = "coul39_1g" Then chiffreg = 6
        If chiffre = "coul39_1d" Then chiffred = 9
        If chiffre = "coul39_1b" Then chiffreb = 3

        If chiffre = "coul39_3g" Then chiffreg = 3
        If chiffre = "coul39_3d" Then chiffred = 6
        If chiffre = "coul39_3b" Then chiffreb = 9

        If chiffre = "coul39_5g" Then chiffreg = 9
        If chiffre = "coul39_5d" Then chiffred = 3
        If chiffre = "coul39_5b" Then chiffreb = 6

        If chiffre = "coul40_1g" Then chiffreg = 8
        If chiffre = "coul40_1d" Then chiffred = 7
        If chiffre = "coul40_1b" Then chiffreb = 8

        If chiffre = "coul40_3g" Then chiffreg = 8
        If chiffre = "coul40_3d" Then chiffred = 8
        If chiffre = "coul40_3b" Then chiffreb = 7

        If chiffre = "coul40_5g" Then chiffreg = 7
        If chiffre = "coul40_5d" Then chiffred = 8
        If chiffre = "coul40_5b" Then chiffreb = 8

        If chiffre = "coul41_1g" Then chiffreg = 1
        If chiffre = "coul41_1d" Then chiffred = 5
        If chiffre = "coul41_1b" Then chiffreb = 1

        If chiffre = "coul41_3g" Then chiffreg = 1
        If chiffre = "coul41_3d" Then chiffred = 1
        If chiffre = "coul41_3b" Then chiffreb = 5

        If chiffre = "coul41_5g" Then chiffreg = 5
        If chiffre = "coul41_5d" Then chiffred = 1
        If chiffre = "coul41_5b" Then chiffreb = 1

        If chiffre = "coul42_1g" Then chiffreg = 3
        If chiffre = "coul42_1d" Then chiffred = 7
        If chiffre = "coul42_1b" Then chiffreb = 7

        If chiffre = "coul42_3g" Then chiffreg = 7
        If chiffre = "coul42_3d" Then chiffred = 3
        If chiffre = "coul42_3b" Then chiffreb = 7

        If chiffre = "coul42_5g" Then chiffreg = 7
        If chiffre = "coul42_5d" Then chiffred = 7
        If chiffre = "coul42_5b" Then chiffreb = 3

        If chiffre = "coul43_1g" Then chiffreg = 3
        If chiffre = "coul43_1d" Then chiffred = 4
        If chiffre = "coul43_1b" Then chiffreb = 3

        If chiffre = "coul43_3g" Then chiffreg = 3
        If chiffre = "coul43_3d" Then chiffred = 3
        If chiffre = "coul43_3b" Then chiffreb = 4

        If chiffre = "coul43_5g" Then chiffreg = 4
        If chiffre = "coul43_5d" Then chiffred = 3
        If chiffre = "coul43_5b" Then chiffreb = 3

        If chiffre = "coul44_1g" Then chiffreg = 2
        If chiffre = "coul44_1d" Then chiffred = 3
        If chiffre = "coul44_1b" Then chiffreb = 6

        If chiffre = "coul44_3g" Then chiffreg = 6
        If chiffre = "coul44_3d" Then chiffred = 2
        If chiffre = "coul44_3b" Then chiffreb = 3

        If chiffre = "coul44_5g" Then chiffreg = 3
        If chiffre = "coul44_5d" Then chiffred = 6
        If chiffre = "coul44_5b" Then chiffreb = 2

        If chiffre = "coul45_1g" Then chiffreg = 2
        If chiffre = "coul45_1d" Then chiffred = 8
        If chiffre = "coul45_1b" Then chiffreb = 2

        If chiffre = "coul45_3g" Then chiffreg = 2
        If chiffre = "coul45_3d" Then chiffred = 2
        If chiffre = "coul45_3b" Then chiffreb = 8

        If chiffre = "coul45_5g" Then chiffreg = 8
        If chiffre = "coul45_5d" Then chiffred = 2
        If chiffre = "coul45_5b" Then chiffreb = 2

        If chiffre = "coul46_1g" Then chiffreg = 2
        If chiffre = "coul46_1d" Then chiffred = 6
        If chiffre = "coul46_1b" Then chiffreb = 3

        If chiffre = "coul46_3g" Then chiffreg = 3
        If chiffre = "coul46_3d" Then chiffred = 2
        If chiffre = "coul46_3b" Then chiffreb = 6

        If chiffre = "coul46_5g" Then chiffreg = 6
        If chiffre = "coul46_5d" Then chiffred = 3
        If chiffre = "coul46_5b" Then chiffreb = 2

        If chiffre = "coul47_1g" Then chiffreg = 2
        If chiffre = "coul47_1d" Then chiffred = 3
        If chiffre = "coul47_1b" Then chiffreb = 7

        If chiffre = "coul47_3g" Then chiffreg = 7
        If chiffre = "coul47_3d" Then chiffred = 2
        If chiffre = "coul47_3b" Then chiffreb = 3

        If chiffre = "coul47_5g" Then chiffreg = 3
        If chiffre = "coul47_5d" Then chiffred = 7
        If chiffre = "coul47_5b" Then chiffreb = 2

        If chiffre = "coul48_1g" Then chiffreg = 2
        If chiffre = "coul48_1d" Then chiffred = 7
        If chiffre = "coul48_1b" Then chiffreb = 4

        If chiffre = "coul48_3g" Then chiffreg = 4
        If chiffre = "coul48_3d" Then chiffred = 2
        If chiffre = "coul48_3b" Then chiffreb = 7

        If chiffre = "coul48_5g" Then chiffreg = 7
        If chiffre = "coul48_5d" Then chiffred = 4
        If chiffre = "coul48_5b" Then chiffreb = 2

        If chiffre = "coul49_1g" Then chiffreg = 2
        If chiffre = "coul49_1d" Then chiffred = 1
        If chiffre = "coul49_1b" Then chiffreb = 8

        If chiffre = "coul49_3g" Then chiffreg = 8
        If chiffre = "coul49_3d" Then chiffred = 2
        If chiffre = "coul49_3b" Then chiffreb = 1

        If chiffre = "coul49_5g" Then chiffreg = 1
        If chiffre = "coul49_5d" Then chiffred = 8
        If chiffre = "coul49_5b" Then chiffreb = 2

        If chiffre = "coul50_1g" Then chiffreg = 2
        If chiffre = "coul50_1d" Then chiffred = 6
        If chiffre = "coul50_1b" Then chiffreb = 5

        If chiffre = "coul50_3g" Then chiffreg = 5
        If chiffre = "coul50_3d" Then chiffred = 2
        If chiffre = "coul50_3b" Then chiffreb = 6

        If chiffre = "coul50_5g" Then chiffreg = 6
        If chiffre = "coul50_5d" Then chiffred = 5
        If chiffre = "coul50_5b" Then chiffreb = 2

        If chiffre = "coul51_1g" Then chiffreg = 1
        If chiffre = "coul51_1d" Then chiffred = 5
        If chiffre = "coul51_1b" Then chiffreb = 4

        If chiffre = "coul51_3g" Then chiffreg = 4
        If chiffre = "coul51_3d" Then chiffred = 1
        If chiffre = "coul51_3b" Then chiffreb = 5

        If chiffre = "coul51_5g" Then chiffreg = 5
        If chiffre = "coul51_5d" Then chiffred = 4
        If chiffre = "coul51_5b" Then chiffreb = 1

        If chiffre = "coul52_1g" Then chiffreg = 2
        If chiffre = "coul52_1d" Then chiffred = 4
        If chiffre = "coul52_1b" Then chiffreb = 6

        If chiffre = "coul52_3g" Then chiffreg = 6
        If chiffre = "coul52_3d" Then chiffred = 2
        If chiffre = "coul52_3b" Then chiffreb = 4

        If chiffre = "coul52_5g" Then chiffreg = 4
        If chiffre = "coul52_5d" Then chiffred = 6
        If chiffre = "coul52_5b" Then chiffreb = 2

        If chiffre = "coul53_1g" Then chiffreg = 1
        If chiffre = "coul53_1d" Then chiffred = 1
        If chiffre = "coul53_1b" Then chiffreb = 4

        If chiffre = "coul53_3g" Then chiffreg = 4
        If chiffre = "coul53_3d" Then chiffred = 1
        If chiffre = "coul53_3b" Then chiffreb = 1

        If chiffre = "coul53_5g" Then chiffreg = 1
        If chiffre = "coul53_5d" Then chiffred = 4
        If chiffre = "coul53_5b" Then chiffreb = 1

        If chiffre = "coul54_1g" Then chiffreg = 2
        If chiffre = "coul54_1d" Then chiffred = 3
        If chiffre = "coul54_1b" Then chiffreb = 9

        If chiffre = "coul54_3g" Then chiffreg = 9
        If chiffre = "coul54_3d" Then chiffred = 2
        If chiffre = "coul54_3b" Then chiffreb = 3

        If chiffre = "coul54_5g" Then chiffreg = 3
        If chiffre = "coul54_5d" Then chiffred = 9
        If chiffre = "coul54_5b" Then chiffreb = 2

        If chiffre = "coul55_1g" Then chiffreg = 1
        If chiffre = "coul55_1d" Then chiffred = 8
        If chiffre = "coul55_1b" Then chiffreb = 5

        If chiffre = "coul55_3g" Then chiffreg = 5
        If chiffre = "coul55_3d" Then chiffred = 1
        If chiffre = "coul55_3b" Then chiffreb = 8

        If chiffre = "coul55_5g" Then chiffreg = 8
        If chiffre = "coul55_5d" Then chiffred = 5
        If chiffre = "coul55_5b" Then chiffreb = 1

        If chiffre = "coul56_1g" Then chiffreg = 3
        If chiffre = "coul56_1d" Then chiffred = 4
        If chiffre = "coul56_1b" Then chiffreb = 2

        If chiffre = "coul56_3g" Then chiffreg = 2
        If chiffre = "coul56_3d" Then chiffred = 3
        If chiffre = "coul56_3b" Then chiffreb = 4

        If chiffre = "coul56_5g" Then chiffreg = 4
        If chiffre = "coul56_5d" Then chiffred = 2
        If chiffre = "coul56_5b" Then chiffreb = 3

        If chiffre = "coul57_1g" Then chiffreg = 1
        If chiffre = "coul57_1d" Then chiffred = 6
        If chiffre = "coul57_1b" Then chiffreb = 3

        If chiffre = "coul57_3g" Then chiffreg = 3
        If chiffre = "coul57_3d" Then chiffred = 1
        If chiffre = "coul57_3b" Then chiffreb = 6

        If chiffre = "coul57_5g" Then chiffreg = 6
        If chiffre = "coul57_5d" Then chiffred = 3
        If chiffre = "coul57_5b" Then chiffreb = 1

        If chiffre = "coul58_1g" Then chiffreg = 1
        If chiffre = "coul58_1d" Then chiffred = 8
        If chiffre = "coul58_1b" Then chiffreb = 1

        If chiffre = "coul58_3g" Then chiffreg = 1
        If chiffre = "coul58_3d" Then chiffred = 1
        If chiffre = "coul58_3b" Then chiffreb = 8

        If chiffre = "coul58_5g" Then chiffreg = 8
        If chiffre = "coul58_5d" Then chiffred = 1
        If chiffre = "coul58_5b" Then chiffreb = 1

        If chiffre = "coul59_1g" Then chiffreg = 1
        If chiffre = "coul59_1d" Then chiffred = 3
        If chiffre = "coul59_1b" Then chiffreb = 9

        If chiffre = "coul59_3g" Then chiffreg = 9
        If chiffre = "coul59_3d" Then chiffred = 1
        If chiffre = "coul59_3b" Then chiffreb = 3

        If chiffre = "coul59_5g" Then chiffreg = 3
        If chiffre = "coul59_5d" Then chiffred = 9
        If chiffre = "coul59_5b" Then chiffreb = 1

        If chiffre = "coul60_1g" Then chiffreg = 2
        If chiffre = "coul60_1d" Then chiffred = 7
        If chiffre = "coul60_1b" Then chiffreb = 5

        If chiffre = "coul60_3g" Then chiffreg = 5
        If chiffre = "coul60_3d" Then chiffred = 2
        If chiffre = "coul60_3b" Then chiffreb = 7

        If chiffre = "coul60_5g" Then chiffreg = 7
        If chiffre = "coul60_5d" Then chiffred = 5
        If chiffre = "coul60_5b" Then chiffreb = 2

        If chiffre = "coul61_1g" Then chiffreg = 1
        If chiffre = "coul61_1d" Then chiffred = 6
        If chiffre = "coul61_1b" Then chiffreb = 5

        If chiffre = "coul61_3g" Then chiffreg = 5
        If chiffre = "coul61_3d" Then chiffred = 1
        If chiffre = "coul61_3b" Then chiffreb = 6

        If chiffre = "coul61_5g" Then chiffreg = 6
        If chiffre = "coul61_5d" Then chiffred = 5
        If chiffre = "coul61_5b" Then chiffreb = 1
    End Sub
End Class
