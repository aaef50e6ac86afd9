' Turns a key in couleur1, naming a triangle, a position and a side, into a colour number from 1
' to 4 left in couleur. The routine takes no arguments and returns nothing, so key and answer pass
' only through those two variables, which are not local to it: a caller sets couleur1, calls
' couleur_triangle, then reads couleur. Nothing else is read or changed, and one call affects the
' next only through what stays in couleur. All eighteen values of a triangle follow from the three
' colours at its position 2, and only six such triples occur across the 61 triangles.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Sets couleur from the side key in couleur1. A key is "coul", then a triangle number from 1
    ''' to 61, then "_", then a position from 1 to 6, then a side letter, as in "coul12_4d".
    ''' Positions 2, 4 and 6 take the side letters g, d and h. Positions 1, 3 and 5 take g, d and b.
    ''' That makes 61 × 6 × 3 = 1098 keys, one per line, and every result is 1, 2, 3 or 4. A key
    ''' that matches none of them leaves couleur unchanged, so it may still hold the colour from an
    ''' earlier call. A caller that must notice a miss has to put a value outside 1 to 4 in couleur
    ''' before calling.
    ''' </summary>
    Sub couleur_triangle()
        ' Every test runs on every call, because nothing here uses ElseIf or leaves the routine
        ' early. No key appears twice, so at most one line assigns, and the order of the lines
        ' does not change the result. If a key were entered twice, the later line would win
        ' without any sign of it. Each test compares the whole string, so "coul1_2g" never matches
        ' "coul10_2g" or "coul11_2g". Whether letter case matters follows the Option Compare
        ' setting in force for the file. An even position paired with b, as in "coul1_2b", or an
        ' odd position paired with h, matches nothing.
        If couleur1 = "coul1_2g" Then couleur = 1 ' ---------------- 1 -------- 2
        ' Every triangle's eighteen keys follow from its position-2 colours. Call them x for g, y
        ' for d and z for h. Position 4 is then g y, d z, h x. Position 6 is g z, d x, h y.
        ' Position 1 is g z, d y, b x. Position 3 is g x, d z, b y. Position 5 is g y, d x, b z.
        ' For triangle 1, x = 1, y = 2 and z = 3, so position 3 comes out as g1 d3 b2, which is
        ' what its lines in the second half assign. Every triangle in the table fits this pattern.
        If couleur1 = "coul1_2d" Then couleur = 2
        ' Counted by colour over all 1098 keys: a triangle shows each of its three colours on one
        ' side of each of its six positions, so each of them comes up six times. Colours 1, 2 and
        ' 3 each belong to 54 triangles, which gives 324 keys apiece. Colour 4 belongs only to the
        ' 21 triangles from 41 to 61, which gives 126 keys, and 3 × 324 + 126 = 1098. If an edit
        ' changes these totals, some position has lost its one-of-each property.
        If couleur1 = "coul1_2h" Then couleur = 3
        ' Within one triangle, position 4 is position 2 turned one step. g takes the colour d had
        ' at position 2, d takes h's colour and h takes g's. Position 6 repeats the same step from
        ' position 4. For triangle 1, position 2 gives g1 d2 h3, position 4 gives g2 d3 h1 and
        ' position 6 gives g3 d1 h2. The three sides of one position always carry three different
        ' colours, and all three positions of a triangle use the same three colours. Changing one
        ' side while keeping that rotation means changing the matching sides of the other two
        ' positions as well.
        If couleur1 = "coul1_4g" Then couleur = 2
        ' Within one triangle, the three sides of every position add up to the same total, because
        ' they are the same three colours in a new order. Here 2 + 3 + 1 = 6, as at every position
        ' of triangles 1 to 40. The total is 7 for triangles 41 to 47, 8 for 48 to 54 and 9 for 55
        ' to 61. That gives a quick check on an edited row, though it cannot catch two colours
        ' swapped within a row.
        If couleur1 = "coul1_4d" Then couleur = 3
        If couleur1 = "coul1_4h" Then couleur = 1
        ' Turning position 6 one more step, with g taking d's 1, d taking h's 2 and h taking g's
        ' 3, gives g1 d2 h3, which is position 2 again. The three even rows therefore form a
        ' closed cycle of length three, and any one of them fixes the other two.
        If couleur1 = "coul1_6g" Then couleur = 3
        ' Reading down one side instead of across one position gives the same result: g gives 1, 2
        ' and 3 at positions 2, 4 and 6, d gives 2, 3 and 1, and h gives 3, 1 and 2. So for a
        ' fixed triangle and side, no two even positions share a colour. This holds for every
        ' triangle in the table.
        If couleur1 = "coul1_6d" Then couleur = 1
        If couleur1 = "coul1_6h" Then couleur = 2
        ' Triangles 2, 3 and 4 carry exactly the same nine values as triangle 1. "coul3_4h", for
        ' example, gives 1 just as "coul1_4h" does.
        If couleur1 = "coul2_2g" Then couleur = 1 ' ---------------- 2 -------- 3
        ' The eighteen keys of one triangle are not kept together. Triangle 2's nine even-position
        ' lines sit here, and its nine odd-position lines sit in the second half, starting at the
        ' test for "coul2_1g", so a change to one triangle has to be made in both places. A text
        ' search for "coul2_" finds triangle 2 alone, while "coul2" without the underscore also
        ' finds every key of triangles 20 to 29.
        If couleur1 = "coul2_2d" Then couleur = 2
        If couleur1 = "coul2_2h" Then couleur = 3
        If couleur1 = "coul2_4g" Then couleur = 2
        If couleur1 = "coul2_4d" Then couleur = 3
        If couleur1 = "coul2_4h" Then couleur = 1
        If couleur1 = "coul2_6g" Then couleur = 3
        If couleur1 = "coul2_6d" Then couleur = 1
        If couleur1 = "coul2_6h" Then couleur = 2
        ' If couleur1 holds Nothing, Visual Basic compares it as an empty string, so it equals no
        ' key, every test fails and couleur keeps whatever it held. A key with a leading or
        ' trailing blank, such as "coul3_2g " with a space at the end, fails in the same way,
        ' because each test compares the whole string and nothing here trims it.
        If couleur1 = "coul3_2g" Then couleur = 1 ' ---------------- 3 -------- 5
        If couleur1 = "coul3_2d" Then couleur = 2
        If couleur1 = "coul3_2h" Then couleur = 3
        If couleur1 = "coul3_4g" Then couleur = 2
        If couleur1 = "coul3_4d" Then couleur = 3
        If couleur1 = "coul3_4h" Then couleur = 1
        If couleur1 = "coul3_6g" Then couleur = 3
        If couleur1 = "coul3_6d" Then couleur = 1
        If couleur1 = "coul3_6h" Then couleur = 2
        ' Tracing "coul4_6d" with triangle 4's position-2 row g1 d2 h3, so x = 1, y = 2 and z = 3:
        ' d at position 6 takes x, which gives 1, the value this group assigns. Triangle 4 is the
        ' last of the four triangles built on that row.
        If couleur1 = "coul4_2g" Then couleur = 1 ' ---------------- 4 -------- 6
        If couleur1 = "coul4_2d" Then couleur = 2
        If couleur1 = "coul4_2h" Then couleur = 3
        If couleur1 = "coul4_4g" Then couleur = 2
        If couleur1 = "coul4_4d" Then couleur = 3
        If couleur1 = "coul4_4h" Then couleur = 1
        If couleur1 = "coul4_6g" Then couleur = 3
        If couleur1 = "coul4_6d" Then couleur = 1
        If couleur1 = "coul4_6h" Then couleur = 2
        ' Triangles 5 to 10 start position 2 at g1 d3 h2, which is triangle 1's start with d and h
        ' swapped. The same one-step turn then gives g3 d2 h1 at position 4 and g2 d1 h3 at
        ' position 6.
        If couleur1 = "coul5_2g" Then couleur = 1 ' ---------------- 5 -------- 7
        ' Setting triangle 5 beside triangle 1 shows how little the swap changes. Of the nine
        ' even-position keys, only those for position 2 g, position 4 h and position 6 d give the
        ' same colour in both, and that colour is 1 each time. The other six trade 2 for 3 or 3
        ' for 2. Their odd positions behave the same way, where position 1 b, position 3 g and
        ' position 5 d hold 1 in both triangles.
        If couleur1 = "coul5_2d" Then couleur = 3
        If couleur1 = "coul5_2h" Then couleur = 2
        If couleur1 = "coul5_4g" Then couleur = 3
        If couleur1 = "coul5_4d" Then couleur = 2
        If couleur1 = "coul5_4h" Then couleur = 1
        If couleur1 = "coul5_6g" Then couleur = 2
        If couleur1 = "coul5_6d" Then couleur = 1
        If couleur1 = "coul5_6h" Then couleur = 3
        ' With triangle 6's row x = 1, y = 3, z = 2, "coul6_4g" takes y and gives 3, and
        ' "coul6_6h" also takes y and gives 3. A colour can come up again in one triangle only on
        ' a different side at a different position, never twice within one position.
        If couleur1 = "coul6_2g" Then couleur = 1 ' ---------------- 6 -------- 8
        If couleur1 = "coul6_2d" Then couleur = 3
        If couleur1 = "coul6_2h" Then couleur = 2
        If couleur1 = "coul6_4g" Then couleur = 3
        If couleur1 = "coul6_4d" Then couleur = 2
        If couleur1 = "coul6_4h" Then couleur = 1
        If couleur1 = "coul6_6g" Then couleur = 2
        If couleur1 = "coul6_6d" Then couleur = 1
        If couleur1 = "coul6_6h" Then couleur = 3
        ' Reaching triangle 7's lines costs no less than reaching triangle 61's. Since there is no
        ' early exit, each call makes all 1098 string comparisons whatever the key, so the time
        ' per call does not depend on which key is asked for.
        If couleur1 = "coul7_2g" Then couleur = 1 ' ---------------- 7 -------- 10
        If couleur1 = "coul7_2d" Then couleur = 3
        If couleur1 = "coul7_2h" Then couleur = 2
        If couleur1 = "coul7_4g" Then couleur = 3
        If couleur1 = "coul7_4d" Then couleur = 2
        If couleur1 = "coul7_4h" Then couleur = 1
        If couleur1 = "coul7_6g" Then couleur = 2
        If couleur1 = "coul7_6d" Then couleur = 1
        If couleur1 = "coul7_6h" Then couleur = 3
        ' Only six position-2 rows occur in the whole table: 1 3 2 here, 1 2 3 for triangles 1 to
        ' 4, 2 3 1 for 11 to 15 and 33 to 40, 1 2 4 for 41 to 47, 1 3 4 for 48 to 54 and 2 3 4 for
        ' 55 to 61. Row 1 3 2 covers triangles 5 to 10 and 16 to 32. The counts are 4, 23, 13, 7,
        ' 7 and 7, which make 61. Triangle 8 therefore gives exactly the same results as the other
        ' 22 triangles on 1 3 2.
        If couleur1 = "coul8_2g" Then couleur = 1 ' ---------------- 8 -------- 9
        If couleur1 = "coul8_2d" Then couleur = 3
        If couleur1 = "coul8_2h" Then couleur = 2
        If couleur1 = "coul8_4g" Then couleur = 3
        If couleur1 = "coul8_4d" Then couleur = 2
        If couleur1 = "coul8_4h" Then couleur = 1
        If couleur1 = "coul8_6g" Then couleur = 2
        If couleur1 = "coul8_6d" Then couleur = 1
        If couleur1 = "coul8_6h" Then couleur = 3
        ' Triangles 1 to 4 and 11 to 15 share one cycle of rows, g1 d2 h3, g2 d3 h1 and g3 d1 h2,
        ' entered at different positions. Triangles such as this one use the mirror cycle g1 d3
        ' h2, g3 d2 h1 and g2 d1 h3. No row of one cycle appears in the other. In the first, d
        ' always holds the colour one above g, with 3 wrapping back to 1. In the second, d holds
        ' the colour one below g.
        If couleur1 = "coul9_2g" Then couleur = 1 ' ---------------- 9 -------- 3
        If couleur1 = "coul9_2d" Then couleur = 3
        If couleur1 = "coul9_2h" Then couleur = 2
        If couleur1 = "coul9_4g" Then couleur = 3
        If couleur1 = "coul9_4d" Then couleur = 2
        If couleur1 = "coul9_4h" Then couleur = 1
        If couleur1 = "coul9_6g" Then couleur = 2
        If couleur1 = "coul9_6d" Then couleur = 1
        If couleur1 = "coul9_6h" Then couleur = 3
        ' Triangle 10 is the first with a two-digit number, so its keys are nine characters long,
        ' against eight for triangles 1 to 9. The number is never padded: "coul09_2g" or
        ' "coul010_2g" matches no line, and neither does a key with a sign or spaces around the
        ' number.
        If couleur1 = "coul10_2g" Then couleur = 1 ' ---------------- 10 ------- 5
        If couleur1 = "coul10_2d" Then couleur = 3
        If couleur1 = "coul10_2h" Then couleur = 2
        If couleur1 = "coul10_4g" Then couleur = 3
        If couleur1 = "coul10_4d" Then couleur = 2
        If couleur1 = "coul10_4h" Then couleur = 1
        If couleur1 = "coul10_6g" Then couleur = 2
        If couleur1 = "coul10_6d" Then couleur = 1
        If couleur1 = "coul10_6h" Then couleur = 3
        ' Triangles 11 to 15 start position 2 at g2 d3 h1, the row that triangles 1 to 4 use for
        ' position 4. Positions 4 and 6 follow as g3 d1 h2 and g1 d2 h3.
        If couleur1 = "coul11_2g" Then couleur = 2 ' ---------------- 11 ------- 6
        ' With x = 2, y = 3 and z = 1 for triangle 11, the pattern gives position 1 as g1 d3 b2,
        ' position 3 as g2 d1 b3 and position 5 as g3 d2 b1. These are exactly the odd-position
        ' lines listed for triangle 11 in the second half.
        If couleur1 = "coul11_2d" Then couleur = 3
        If couleur1 = "coul11_2h" Then couleur = 1
        If couleur1 = "coul11_4g" Then couleur = 3
        If couleur1 = "coul11_4d" Then couleur = 1
        If couleur1 = "coul11_4h" Then couleur = 2
        If couleur1 = "coul11_6g" Then couleur = 1
        If couleur1 = "coul11_6d" Then couleur = 2
        If couleur1 = "coul11_6h" Then couleur = 3
        ' Triangle 12, like every triangle, gives each of its three colours at exactly six of its
        ' eighteen keys. Colour 3 comes from position 2 d, position 4 g and position 6 h here, and
        ' from position 1 d, position 3 b and position 5 g among its odd lines.
        If couleur1 = "coul12_2g" Then couleur = 2 ' ---------------- 12 ------- 8
        If couleur1 = "coul12_2d" Then couleur = 3
        If couleur1 = "coul12_2h" Then couleur = 1
        If couleur1 = "coul12_4g" Then couleur = 3
        If couleur1 = "coul12_4d" Then couleur = 1
        If couleur1 = "coul12_4h" Then couleur = 2
        If couleur1 = "coul12_6g" Then couleur = 1
        If couleur1 = "coul12_6d" Then couleur = 2
        If couleur1 = "coul12_6h" Then couleur = 3
        ' "coul13_4d" can be worked out without the table. Triangle 13 uses row 2 3 1, so z = 1,
        ' and d at position 4 always takes z, which gives 1 as the line below does.
        If couleur1 = "coul13_2g" Then couleur = 2 ' ---------------- 13 ------- 9
        If couleur1 = "coul13_2d" Then couleur = 3
        If couleur1 = "coul13_2h" Then couleur = 1
        If couleur1 = "coul13_4g" Then couleur = 3
        If couleur1 = "coul13_4d" Then couleur = 1
        If couleur1 = "coul13_4h" Then couleur = 2
        If couleur1 = "coul13_6g" Then couleur = 1
        If couleur1 = "coul13_6d" Then couleur = 2
        If couleur1 = "coul13_6h" Then couleur = 3
        If couleur1 = "coul14_2g" Then couleur = 2 ' ---------------- 14 ------- 10
        If couleur1 = "coul14_2d" Then couleur = 3
        If couleur1 = "coul14_2h" Then couleur = 1
        If couleur1 = "coul14_4g" Then couleur = 3
        If couleur1 = "coul14_4d" Then couleur = 1
        If couleur1 = "coul14_4h" Then couleur = 2
        If couleur1 = "coul14_6g" Then couleur = 1
        If couleur1 = "coul14_6d" Then couleur = 2
        If couleur1 = "coul14_6h" Then couleur = 3
        ' Triangle 15 ends the first run on row 2 3 1. Triangle 16 switches back to 1 3 2, and 2 3
        ' 1 does not return until triangle 33, so a triangle's number says nothing about its row
        ' beyond the six ranges the table uses.
        If couleur1 = "coul15_2g" Then couleur = 2 ' ---------------- 15 ------- 7
        If couleur1 = "coul15_2d" Then couleur = 3
        If couleur1 = "coul15_2h" Then couleur = 1
        If couleur1 = "coul15_4g" Then couleur = 3
        If couleur1 = "coul15_4d" Then couleur = 1
        If couleur1 = "coul15_4h" Then couleur = 2
        If couleur1 = "coul15_6g" Then couleur = 1
        If couleur1 = "coul15_6d" Then couleur = 2
        If couleur1 = "coul15_6h" Then couleur = 3
        ' Triangles 16 to 32 reuse the even-position values of triangles 5 to 10 unchanged: g1 d3
        ' h2, g3 d2 h1, g2 d1 h3. That is seventeen triangles with identical rows, so a change
        ' meant for the whole run has to be repeated in each of them.
        If couleur1 = "coul16_2g" Then couleur = 1 ' ---------------- 16 ------- 2
        ' The result depends on the triangle number only through its row. "coul16_4h" and
        ' "coul5_4h" both give 1, as does the same key for any of the 23 triangles on 1 3 2,
        ' because h at position 4 takes x, which is 1 in that group.
        If couleur1 = "coul16_2d" Then couleur = 3
        If couleur1 = "coul16_2h" Then couleur = 2
        If couleur1 = "coul16_4g" Then couleur = 3
        If couleur1 = "coul16_4d" Then couleur = 2
        If couleur1 = "coul16_4h" Then couleur = 1
        If couleur1 = "coul16_6g" Then couleur = 2
        If couleur1 = "coul16_6d" Then couleur = 1
        If couleur1 = "coul16_6h" Then couleur = 3
        If couleur1 = "coul17_2g" Then couleur = 1 ' ---------------- 17 ------- 4
        If couleur1 = "coul17_2d" Then couleur = 3
        If couleur1 = "coul17_2h" Then couleur = 2
        If couleur1 = "coul17_4g" Then couleur = 3
        If couleur1 = "coul17_4d" Then couleur = 2
        If couleur1 = "coul17_4h" Then couleur = 1
        If couleur1 = "coul17_6g" Then couleur = 2
        If couleur1 = "coul17_6d" Then couleur = 1
        If couleur1 = "coul17_6h" Then couleur = 3
        ' Triangle 18's lines are a copy of triangle 5's, so copying one triangle's block to build
        ' another gives the right values only when both belong to the same group. The triangle
        ' number in each of the nine keys then has to be changed by hand. A number left unchanged
        ' would duplicate a key of the source triangle and leave the new triangle with no match.
        If couleur1 = "coul18_2g" Then couleur = 1 ' ---------------- 18 ------- 9
        If couleur1 = "coul18_2d" Then couleur = 3
        If couleur1 = "coul18_2h" Then couleur = 2
        If couleur1 = "coul18_4g" Then couleur = 3
        If couleur1 = "coul18_4d" Then couleur = 2
        If couleur1 = "coul18_4h" Then couleur = 1
        If couleur1 = "coul18_6g" Then couleur = 2
        If couleur1 = "coul18_6d" Then couleur = 1
        If couleur1 = "coul18_6h" Then couleur = 3
        If couleur1 = "coul19_2g" Then couleur = 1 ' ---------------- 19 ------- 11
        If couleur1 = "coul19_2d" Then couleur = 3
        If couleur1 = "coul19_2h" Then couleur = 2
        If couleur1 = "coul19_4g" Then couleur = 3
        If couleur1 = "coul19_4d" Then couleur = 2
        If couleur1 = "coul19_4h" Then couleur = 1
        If couleur1 = "coul19_6g" Then couleur = 2
        If couleur1 = "coul19_6d" Then couleur = 1
        If couleur1 = "coul19_6h" Then couleur = 3
        If couleur1 = "coul20_2g" Then couleur = 1 ' ---------------- 20 ------- 12
        If couleur1 = "coul20_2d" Then couleur = 3
        If couleur1 = "coul20_2h" Then couleur = 2
        If couleur1 = "coul20_4g" Then couleur = 3
        If couleur1 = "coul20_4d" Then couleur = 2
        If couleur1 = "coul20_4h" Then couleur = 1
        If couleur1 = "coul20_6g" Then couleur = 2
        If couleur1 = "coul20_6d" Then couleur = 1
        If couleur1 = "coul20_6h" Then couleur = 3
        ' With x = 1, y = 3 and z = 2, "coul21_6g" takes z and gives 2, the same colour as
        ' "coul21_2h". g at position 6 and h at position 2 both hold z in every triangle.
        If couleur1 = "coul21_2g" Then couleur = 1 ' ---------------- 21 ------- 10
        If couleur1 = "coul21_2d" Then couleur = 3
        If couleur1 = "coul21_2h" Then couleur = 2
        If couleur1 = "coul21_4g" Then couleur = 3
        If couleur1 = "coul21_4d" Then couleur = 2
        If couleur1 = "coul21_4h" Then couleur = 1
        If couleur1 = "coul21_6g" Then couleur = 2
        If couleur1 = "coul21_6d" Then couleur = 1
        If couleur1 = "coul21_6h" Then couleur = 3
        If couleur1 = "coul22_2g" Then couleur = 1 ' ---------------- 22 ------- 6
        If couleur1 = "coul22_2d" Then couleur = 3
        If couleur1 = "coul22_2h" Then couleur = 2
        If couleur1 = "coul22_4g" Then couleur = 3
        If couleur1 = "coul22_4d" Then couleur = 2
        If couleur1 = "coul22_4h" Then couleur = 1
        If couleur1 = "coul22_6g" Then couleur = 2
        If couleur1 = "coul22_6d" Then couleur = 1
        If couleur1 = "coul22_6h" Then couleur = 3
        If couleur1 = "coul23_2g" Then couleur = 1 ' ---------------- 23 ------- 8
        If couleur1 = "coul23_2d" Then couleur = 3
        If couleur1 = "coul23_2h" Then couleur = 2
        If couleur1 = "coul23_4g" Then couleur = 3
        If couleur1 = "coul23_4d" Then couleur = 2
        If couleur1 = "coul23_4h" Then couleur = 1
        If couleur1 = "coul23_6g" Then couleur = 2
        If couleur1 = "coul23_6d" Then couleur = 1
        If couleur1 = "coul23_6h" Then couleur = 3
        ' Triangle 24 works like the rest of its group: "coul24_2d" takes y and gives 3. Because d
        ' at an odd position repeats d at the next even one, "coul24_1d" in the second half gives
        ' 3 as well.
        If couleur1 = "coul24_2g" Then couleur = 1 ' ---------------- 24 ------- 10
        If couleur1 = "coul24_2d" Then couleur = 3
        If couleur1 = "coul24_2h" Then couleur = 2
        If couleur1 = "coul24_4g" Then couleur = 3
        If couleur1 = "coul24_4d" Then couleur = 2
        If couleur1 = "coul24_4h" Then couleur = 1
        If couleur1 = "coul24_6g" Then couleur = 2
        If couleur1 = "coul24_6d" Then couleur = 1
        If couleur1 = "coul24_6h" Then couleur = 3
        If couleur1 = "coul25_2g" Then couleur = 1 ' ---------------- 25 ------- 14
        If couleur1 = "coul25_2d" Then couleur = 3
        If couleur1 = "coul25_2h" Then couleur = 2
        If couleur1 = "coul25_4g" Then couleur = 3
        If couleur1 = "coul25_4d" Then couleur = 2
        If couleur1 = "coul25_4h" Then couleur = 1
        If couleur1 = "coul25_6g" Then couleur = 2
        If couleur1 = "coul25_6d" Then couleur = 1
        If couleur1 = "coul25_6h" Then couleur = 3
        If couleur1 = "coul26_2g" Then couleur = 1 ' ---------------- 26 ------- 9
        If couleur1 = "coul26_2d" Then couleur = 3
        If couleur1 = "coul26_2h" Then couleur = 2
        If couleur1 = "coul26_4g" Then couleur = 3
        If couleur1 = "coul26_4d" Then couleur = 2
        If couleur1 = "coul26_4h" Then couleur = 1
        If couleur1 = "coul26_6g" Then couleur = 2
        If couleur1 = "coul26_6d" Then couleur = 1
        If couleur1 = "coul26_6h" Then couleur = 3
        If couleur1 = "coul27_2g" Then couleur = 1 ' ---------------- 27 ------- 11
        If couleur1 = "coul27_2d" Then couleur = 3
        If couleur1 = "coul27_2h" Then couleur = 2
        If couleur1 = "coul27_4g" Then couleur = 3
        If couleur1 = "coul27_4d" Then couleur = 2
        If couleur1 = "coul27_4h" Then couleur = 1
        If couleur1 = "coul27_6g" Then couleur = 2
        If couleur1 = "coul27_6d" Then couleur = 1
        If couleur1 = "coul27_6h" Then couleur = 3
        ' "coul28_2h" takes z and gives 2. The same colour comes back at "coul28_5b", because b at
        ' an odd position always repeats h three positions on, and position 5 counted three on
        ' wraps past 6 to position 2.
        If couleur1 = "coul28_2g" Then couleur = 1 ' ---------------- 28 ------- 16
        If couleur1 = "coul28_2d" Then couleur = 3
        If couleur1 = "coul28_2h" Then couleur = 2
        If couleur1 = "coul28_4g" Then couleur = 3
        If couleur1 = "coul28_4d" Then couleur = 2
        If couleur1 = "coul28_4h" Then couleur = 1
        If couleur1 = "coul28_6g" Then couleur = 2
        If couleur1 = "coul28_6d" Then couleur = 1
        If couleur1 = "coul28_6h" Then couleur = 3
        If couleur1 = "coul29_2g" Then couleur = 1 ' ---------------- 29 ------- 7
        If couleur1 = "coul29_2d" Then couleur = 3
        If couleur1 = "coul29_2h" Then couleur = 2
        If couleur1 = "coul29_4g" Then couleur = 3
        If couleur1 = "coul29_4d" Then couleur = 2
        If couleur1 = "coul29_4h" Then couleur = 1
        If couleur1 = "coul29_6g" Then couleur = 2
        If couleur1 = "coul29_6d" Then couleur = 1
        If couleur1 = "coul29_6h" Then couleur = 3
        If couleur1 = "coul30_2g" Then couleur = 1 ' ---------------- 30 ------- 9
        If couleur1 = "coul30_2d" Then couleur = 3
        If couleur1 = "coul30_2h" Then couleur = 2
        If couleur1 = "coul30_4g" Then couleur = 3
        If couleur1 = "coul30_4d" Then couleur = 2
        If couleur1 = "coul30_4h" Then couleur = 1
        If couleur1 = "coul30_6g" Then couleur = 2
        If couleur1 = "coul30_6d" Then couleur = 1
        If couleur1 = "coul30_6h" Then couleur = 3
        If couleur1 = "coul31_2g" Then couleur = 1 ' ---------------- 31 ------- 11
        If couleur1 = "coul31_2d" Then couleur = 3
        If couleur1 = "coul31_2h" Then couleur = 2
        If couleur1 = "coul31_4g" Then couleur = 3
        If couleur1 = "coul31_4d" Then couleur = 2
        If couleur1 = "coul31_4h" Then couleur = 1
        If couleur1 = "coul31_6g" Then couleur = 2
        If couleur1 = "coul31_6d" Then couleur = 1
        If couleur1 = "coul31_6h" Then couleur = 3
        ' Triangle 32 ends the seventeen-triangle run. Rows 1 3 2 and 2 3 1 both have y = 3, so
        ' triangles 32 and 33 agree on the six keys that take y, such as "coul32_6h" and
        ' "coul33_6h", which both give 3. They differ on the other twelve, where 1 and 2 trade
        ' places.
        If couleur1 = "coul32_2g" Then couleur = 1 ' ---------------- 32 ------- 16
        If couleur1 = "coul32_2d" Then couleur = 3
        If couleur1 = "coul32_2h" Then couleur = 2
        If couleur1 = "coul32_4g" Then couleur = 3
        If couleur1 = "coul32_4d" Then couleur = 2
        If couleur1 = "coul32_4h" Then couleur = 1
        If couleur1 = "coul32_6g" Then couleur = 2
        If couleur1 = "coul32_6d" Then couleur = 1
        If couleur1 = "coul32_6h" Then couleur = 3
        ' Triangles 33 to 40 reuse the even-position values of triangles 11 to 15. These are the
        ' last triangles limited to colours 1, 2 and 3. No key for a triangle from 1 to 40 ever
        ' yields 4.
        If couleur1 = "coul33_2g" Then couleur = 2 ' ---------------- 33 ------- 22
        ' Every key of triangles 11 to 15 and 33 to 40 gives the same colour as the same side of
        ' triangle 1 two positions higher, with 5 wrapping to 1 and 6 to 2. So "coul33_4h" gives 2
        ' like "coul1_6h", and in the second half "coul33_1g" gives 1 like "coul1_3g". In effect,
        ' these thirteen triangles are triangle 1 with its positions shifted by two.
        If couleur1 = "coul33_2d" Then couleur = 3
        If couleur1 = "coul33_2h" Then couleur = 1
        If couleur1 = "coul33_4g" Then couleur = 3
        If couleur1 = "coul33_4d" Then couleur = 1
        If couleur1 = "coul33_4h" Then couleur = 2
        If couleur1 = "coul33_6g" Then couleur = 1
        If couleur1 = "coul33_6d" Then couleur = 2
        If couleur1 = "coul33_6h" Then couleur = 3
        If couleur1 = "coul34_2g" Then couleur = 2 ' ---------------- 34 ------- 23
        If couleur1 = "coul34_2d" Then couleur = 3
        If couleur1 = "coul34_2h" Then couleur = 1
        If couleur1 = "coul34_4g" Then couleur = 3
        If couleur1 = "coul34_4d" Then couleur = 1
        If couleur1 = "coul34_4h" Then couleur = 2
        If couleur1 = "coul34_6g" Then couleur = 1
        If couleur1 = "coul34_6d" Then couleur = 2
        If couleur1 = "coul34_6h" Then couleur = 3
        If couleur1 = "coul35_2g" Then couleur = 2 ' ---------------- 35 ------- 24
        If couleur1 = "coul35_2d" Then couleur = 3
        If couleur1 = "coul35_2h" Then couleur = 1
        If couleur1 = "coul35_4g" Then couleur = 3
        If couleur1 = "coul35_4d" Then couleur = 1
        If couleur1 = "coul35_4h" Then couleur = 2
        If couleur1 = "coul35_6g" Then couleur = 1
        If couleur1 = "coul35_6d" Then couleur = 2
        If couleur1 = "coul35_6h" Then couleur = 3
        ' Tracing "coul36_6g" with x = 2, y = 3 and z = 1: g at position 6 takes z, which gives 1.
        ' By the shift rule, that is also what "coul1_2g" gives.
        If couleur1 = "coul36_2g" Then couleur = 2 ' ---------------- 36 ------- 28
        If couleur1 = "coul36_2d" Then couleur = 3
        If couleur1 = "coul36_2h" Then couleur = 1
        If couleur1 = "coul36_4g" Then couleur = 3
        If couleur1 = "coul36_4d" Then couleur = 1
        If couleur1 = "coul36_4h" Then couleur = 2
        If couleur1 = "coul36_6g" Then couleur = 1
        If couleur1 = "coul36_6d" Then couleur = 2
        If couleur1 = "coul36_6h" Then couleur = 3
        If couleur1 = "coul37_2g" Then couleur = 2 ' ---------------- 37 ------- 21
        If couleur1 = "coul37_2d" Then couleur = 3
        If couleur1 = "coul37_2h" Then couleur = 1
        If couleur1 = "coul37_4g" Then couleur = 3
        If couleur1 = "coul37_4d" Then couleur = 1
        If couleur1 = "coul37_4h" Then couleur = 2
        If couleur1 = "coul37_6g" Then couleur = 1
        If couleur1 = "coul37_6d" Then couleur = 2
        If couleur1 = "coul37_6h" Then couleur = 3
        If couleur1 = "coul38_2g" Then couleur = 2 ' ---------------- 38 ------- 31
        If couleur1 = "coul38_2d" Then couleur = 3
        If couleur1 = "coul38_2h" Then couleur = 1
        If couleur1 = "coul38_4g" Then couleur = 3
        If couleur1 = "coul38_4d" Then couleur = 1
        If couleur1 = "coul38_4h" Then couleur = 2
        If couleur1 = "coul38_6g" Then couleur = 1
        If couleur1 = "coul38_6d" Then couleur = 2
        If couleur1 = "coul38_6h" Then couleur = 3
        If couleur1 = "coul39_2g" Then couleur = 2 ' ---------------- 39 ------- 34
        If couleur1 = "coul39_2d" Then couleur = 3
        If couleur1 = "coul39_2h" Then couleur = 1
        If couleur1 = "coul39_4g" Then couleur = 3
        If couleur1 = "coul39_4d" Then couleur = 1
        If couleur1 = "coul39_4h" Then couleur = 2
        If couleur1 = "coul39_6g" Then couleur = 1
        If couleur1 = "coul39_6d" Then couleur = 2
        If couleur1 = "coul39_6h" Then couleur = 3
        ' "coul40_4g" takes y and gives 3. Triangle 40 is the last whose row is built only from
        ' colours 1, 2 and 3, so it is also the last where the six sides holding z give 1.
        If couleur1 = "coul40_2g" Then couleur = 2 ' ---------------- 40 ------- 28
        If couleur1 = "coul40_2d" Then couleur = 3
        If couleur1 = "coul40_2h" Then couleur = 1
        If couleur1 = "coul40_4g" Then couleur = 3
        If couleur1 = "coul40_4d" Then couleur = 1
        If couleur1 = "coul40_4h" Then couleur = 2
        If couleur1 = "coul40_6g" Then couleur = 1
        If couleur1 = "coul40_6d" Then couleur = 2
        If couleur1 = "coul40_6h" Then couleur = 3
        ' Colour 4 first appears at triangle 41. Triangles 41 to 47 use 1, 2 and 4, never 3.
        ' Position 2 is g1 d2 h4, and the one-step turn gives g2 d4 h1 at position 4 and g4 d1 h2
        ' at position 6. So "coul41_6g" gives 4.
        If couleur1 = "coul41_2g" Then couleur = 1 ' ---------------- 41 ------- 11
        ' From triangle 41 to 61, colour 4 is always the z of the row. It therefore lands on the
        ' same six position and side pairs in all 21 triangles: h at 2, d at 4, g at 6, and in the
        ' second half g at 1, d at 3 and b at 5. These are the only places any of the 126 keys
        ' giving 4 can appear.
        If couleur1 = "coul41_2d" Then couleur = 2
        If couleur1 = "coul41_2h" Then couleur = 4
        If couleur1 = "coul41_4g" Then couleur = 2
        If couleur1 = "coul41_4d" Then couleur = 4
        If couleur1 = "coul41_4h" Then couleur = 1
        If couleur1 = "coul41_6g" Then couleur = 4
        If couleur1 = "coul41_6d" Then couleur = 1
        If couleur1 = "coul41_6h" Then couleur = 2
        ' Triangle 42, like 41, shares x = 1 and y = 2 with triangle 1 and differs only in z,
        ' which is 4 instead of 3. It matches triangle 1 on 12 of its 18 keys, and the other six
        ' give 4 where triangle 1 gives 3.
        If couleur1 = "coul42_2g" Then couleur = 1 ' ---------------- 42 ------- 27
        If couleur1 = "coul42_2d" Then couleur = 2
        If couleur1 = "coul42_2h" Then couleur = 4
        If couleur1 = "coul42_4g" Then couleur = 2
        If couleur1 = "coul42_4d" Then couleur = 4
        If couleur1 = "coul42_4h" Then couleur = 1
        If couleur1 = "coul42_6g" Then couleur = 4
        If couleur1 = "coul42_6d" Then couleur = 1
        If couleur1 = "coul42_6h" Then couleur = 2
        If couleur1 = "coul43_2g" Then couleur = 1 ' ---------------- 43 ------- 28
        If couleur1 = "coul43_2d" Then couleur = 2
        If couleur1 = "coul43_2h" Then couleur = 4
        If couleur1 = "coul43_4g" Then couleur = 2
        If couleur1 = "coul43_4d" Then couleur = 4
        If couleur1 = "coul43_4h" Then couleur = 1
        If couleur1 = "coul43_6g" Then couleur = 4
        If couleur1 = "coul43_6d" Then couleur = 1
        If couleur1 = "coul43_6h" Then couleur = 2
        If couleur1 = "coul44_2g" Then couleur = 1 ' ---------------- 44 ------- 31
        If couleur1 = "coul44_2d" Then couleur = 2
        If couleur1 = "coul44_2h" Then couleur = 4
        If couleur1 = "coul44_4g" Then couleur = 2
        If couleur1 = "coul44_4d" Then couleur = 4
        If couleur1 = "coul44_4h" Then couleur = 1
        If couleur1 = "coul44_6g" Then couleur = 4
        If couleur1 = "coul44_6d" Then couleur = 1
        If couleur1 = "coul44_6h" Then couleur = 2
        ' "coul45_4g" takes y and gives 2. The same colour reappears at "coul45_5g", since g at an
        ' odd position repeats g at the even position just before it.
        If couleur1 = "coul45_2g" Then couleur = 1 ' ---------------- 45 ------- 32
        If couleur1 = "coul45_2d" Then couleur = 2
        If couleur1 = "coul45_2h" Then couleur = 4
        If couleur1 = "coul45_4g" Then couleur = 2
        If couleur1 = "coul45_4d" Then couleur = 4
        If couleur1 = "coul45_4h" Then couleur = 1
        If couleur1 = "coul45_6g" Then couleur = 4
        If couleur1 = "coul45_6d" Then couleur = 1
        If couleur1 = "coul45_6h" Then couleur = 2
        If couleur1 = "coul46_2g" Then couleur = 1 ' ---------------- 46 ------- 22
        If couleur1 = "coul46_2d" Then couleur = 2
        If couleur1 = "coul46_2h" Then couleur = 4
        If couleur1 = "coul46_4g" Then couleur = 2
        If couleur1 = "coul46_4d" Then couleur = 4
        If couleur1 = "coul46_4h" Then couleur = 1
        If couleur1 = "coul46_6g" Then couleur = 4
        If couleur1 = "coul46_6d" Then couleur = 1
        If couleur1 = "coul46_6h" Then couleur = 2
        ' "coul47_2d" takes y and gives 2, and "coul47_1d" in the second half gives 2 as well,
        ' because d at position 1 always repeats d at position 2.
        If couleur1 = "coul47_2g" Then couleur = 1 ' ---------------- 47 ------- 12
        If couleur1 = "coul47_2d" Then couleur = 2
        If couleur1 = "coul47_2h" Then couleur = 4
        If couleur1 = "coul47_4g" Then couleur = 2
        If couleur1 = "coul47_4d" Then couleur = 4
        If couleur1 = "coul47_4h" Then couleur = 1
        If couleur1 = "coul47_6g" Then couleur = 4
        If couleur1 = "coul47_6d" Then couleur = 1
        If couleur1 = "coul47_6h" Then couleur = 2
        ' Triangles 48 to 54 use 1, 3 and 4, never 2: g1 d3 h4, then g3 d4 h1, then g4 d1 h3.
        If couleur1 = "coul48_2g" Then couleur = 1 ' ---------------- 48 ------- 33
        ' Triangles 48 to 54 share x = 1 and z = 4 with 41 to 47 and differ only in y, which is 3
        ' instead of 2. So triangle 48 matches triangle 41 on 12 of 18 keys. The six that differ
        ' are the sides holding y: d at 2, g at 4, h at 6, d at 1, b at 3 and g at 5.
        If couleur1 = "coul48_2d" Then couleur = 3
        If couleur1 = "coul48_2h" Then couleur = 4
        If couleur1 = "coul48_4g" Then couleur = 3
        If couleur1 = "coul48_4d" Then couleur = 4
        If couleur1 = "coul48_4h" Then couleur = 1
        If couleur1 = "coul48_6g" Then couleur = 4
        If couleur1 = "coul48_6d" Then couleur = 1
        If couleur1 = "coul48_6h" Then couleur = 3
        If couleur1 = "coul49_2g" Then couleur = 1 ' ---------------- 49 ------- 34
        If couleur1 = "coul49_2d" Then couleur = 3
        If couleur1 = "coul49_2h" Then couleur = 4
        If couleur1 = "coul49_4g" Then couleur = 3
        If couleur1 = "coul49_4d" Then couleur = 4
        If couleur1 = "coul49_4h" Then couleur = 1
        If couleur1 = "coul49_6g" Then couleur = 4
        If couleur1 = "coul49_6d" Then couleur = 1
        If couleur1 = "coul49_6h" Then couleur = 3
        ' Tracing "coul50_6d" with x = 1, y = 3 and z = 4: d at position 6 takes x, which gives 1.
        If couleur1 = "coul50_2g" Then couleur = 1 ' ---------------- 50 ------- 33
        If couleur1 = "coul50_2d" Then couleur = 3
        If couleur1 = "coul50_2h" Then couleur = 4
        If couleur1 = "coul50_4g" Then couleur = 3
        If couleur1 = "coul50_4d" Then couleur = 4
        If couleur1 = "coul50_4h" Then couleur = 1
        If couleur1 = "coul50_6g" Then couleur = 4
        If couleur1 = "coul50_6d" Then couleur = 1
        If couleur1 = "coul50_6h" Then couleur = 3
        If couleur1 = "coul51_2g" Then couleur = 1 ' ---------------- 51 ------- 17
        If couleur1 = "coul51_2d" Then couleur = 3
        If couleur1 = "coul51_2h" Then couleur = 4
        If couleur1 = "coul51_4g" Then couleur = 3
        If couleur1 = "coul51_4d" Then couleur = 4
        If couleur1 = "coul51_4h" Then couleur = 1
        If couleur1 = "coul51_6g" Then couleur = 4
        If couleur1 = "coul51_6d" Then couleur = 1
        If couleur1 = "coul51_6h" Then couleur = 3
        If couleur1 = "coul52_2g" Then couleur = 1 ' ---------------- 52 ------- 21
        If couleur1 = "coul52_2d" Then couleur = 3
        If couleur1 = "coul52_2h" Then couleur = 4
        If couleur1 = "coul52_4g" Then couleur = 3
        If couleur1 = "coul52_4d" Then couleur = 4
        If couleur1 = "coul52_4h" Then couleur = 1
        If couleur1 = "coul52_6g" Then couleur = 4
        If couleur1 = "coul52_6d" Then couleur = 1
        If couleur1 = "coul52_6h" Then couleur = 3
        ' "coul53_4h" takes x and gives 1. Position 4 counted three on wraps to position 1, so
        ' "coul53_1b" in the second half gives 1 as well.
        If couleur1 = "coul53_2g" Then couleur = 1 ' ---------------- 53 ------- 22
        If couleur1 = "coul53_2d" Then couleur = 3
        If couleur1 = "coul53_2h" Then couleur = 4
        If couleur1 = "coul53_4g" Then couleur = 3
        If couleur1 = "coul53_4d" Then couleur = 4
        If couleur1 = "coul53_4h" Then couleur = 1
        If couleur1 = "coul53_6g" Then couleur = 4
        If couleur1 = "coul53_6d" Then couleur = 1
        If couleur1 = "coul53_6h" Then couleur = 3
        If couleur1 = "coul54_2g" Then couleur = 1 ' ---------------- 54 ------- 23
        If couleur1 = "coul54_2d" Then couleur = 3
        If couleur1 = "coul54_2h" Then couleur = 4
        If couleur1 = "coul54_4g" Then couleur = 3
        If couleur1 = "coul54_4d" Then couleur = 4
        If couleur1 = "coul54_4h" Then couleur = 1
        If couleur1 = "coul54_6g" Then couleur = 4
        If couleur1 = "coul54_6d" Then couleur = 1
        If couleur1 = "coul54_6h" Then couleur = 3
        ' Triangles 55 to 61 use 2, 3 and 4, never 1: g2 d3 h4, then g3 d4 h2, then g4 d2 h3.
        ' Across 41 to 47, 48 to 54 and 55 to 61, each triangle leaves out exactly one of the four
        ' colours.
        If couleur1 = "coul55_2g" Then couleur = 2 ' ---------------- 55 ------- 24
        ' Triangles 55 to 61 share y = 3 and z = 4 with 48 to 54 and differ only in x, which is 2
        ' instead of 1. The six keys that change are g at 2, h at 4, d at 6, b at 1, g at 3 and d
        ' at 5. Set against triangle 11, which has row 2 3 1, they differ only where z goes from 1
        ' to 4.
        If couleur1 = "coul55_2d" Then couleur = 3
        If couleur1 = "coul55_2h" Then couleur = 4
        If couleur1 = "coul55_4g" Then couleur = 3
        If couleur1 = "coul55_4d" Then couleur = 4
        If couleur1 = "coul55_4h" Then couleur = 2
        If couleur1 = "coul55_6g" Then couleur = 4
        If couleur1 = "coul55_6d" Then couleur = 2
        If couleur1 = "coul55_6h" Then couleur = 3
        If couleur1 = "coul56_2g" Then couleur = 2 ' ---------------- 56 ------- 27
        If couleur1 = "coul56_2d" Then couleur = 3
        If couleur1 = "coul56_2h" Then couleur = 4
        If couleur1 = "coul56_4g" Then couleur = 3
        If couleur1 = "coul56_4d" Then couleur = 4
        If couleur1 = "coul56_4h" Then couleur = 2
        If couleur1 = "coul56_6g" Then couleur = 4
        If couleur1 = "coul56_6d" Then couleur = 2
        If couleur1 = "coul56_6h" Then couleur = 3
        If couleur1 = "coul57_2g" Then couleur = 2 ' ---------------- 57 ------- 28
        If couleur1 = "coul57_2d" Then couleur = 3
        If couleur1 = "coul57_2h" Then couleur = 4
        If couleur1 = "coul57_4g" Then couleur = 3
        If couleur1 = "coul57_4d" Then couleur = 4
        If couleur1 = "coul57_4h" Then couleur = 2
        If couleur1 = "coul57_6g" Then couleur = 4
        If couleur1 = "coul57_6d" Then couleur = 2
        If couleur1 = "coul57_6h" Then couleur = 3
        ' "coul58_4d" takes z and gives 4, one of the six fixed places where colour 4 can appear.
        If couleur1 = "coul58_2g" Then couleur = 2 ' ---------------- 58 ------- 17
        If couleur1 = "coul58_2d" Then couleur = 3
        If couleur1 = "coul58_2h" Then couleur = 4
        If couleur1 = "coul58_4g" Then couleur = 3
        If couleur1 = "coul58_4d" Then couleur = 4
        If couleur1 = "coul58_4h" Then couleur = 2
        If couleur1 = "coul58_6g" Then couleur = 4
        If couleur1 = "coul58_6d" Then couleur = 2
        If couleur1 = "coul58_6h" Then couleur = 3
        If couleur1 = "coul59_2g" Then couleur = 2 ' ---------------- 59 ------- 19
        If couleur1 = "coul59_2d" Then couleur = 3
        If couleur1 = "coul59_2h" Then couleur = 4
        If couleur1 = "coul59_4g" Then couleur = 3
        If couleur1 = "coul59_4d" Then couleur = 4
        If couleur1 = "coul59_4h" Then couleur = 2
        If couleur1 = "coul59_6g" Then couleur = 4
        If couleur1 = "coul59_6d" Then couleur = 2
        If couleur1 = "coul59_6h" Then couleur = 3
        If couleur1 = "coul60_2g" Then couleur = 2 ' ---------------- 60 ------- 22
        If couleur1 = "coul60_2d" Then couleur = 3
        If couleur1 = "coul60_2h" Then couleur = 4
        If couleur1 = "coul60_4g" Then couleur = 3
        If couleur1 = "coul60_4d" Then couleur = 4
        If couleur1 = "coul60_4h" Then couleur = 2
        If couleur1 = "coul60_6g" Then couleur = 4
        If couleur1 = "coul60_6d" Then couleur = 2
        If couleur1 = "coul60_6h" Then couleur = 3
        ' Triangle 61's last even line, "coul61_6h", takes y and gives 3. It is the final test for
        ' an even position. Every key tested after it has an odd position and side b in place of
        ' h.
        If couleur1 = "coul61_2g" Then couleur = 2 ' ---------------- 61 ------- 12
        If couleur1 = "coul61_2d" Then couleur = 3
        If couleur1 = "coul61_2h" Then couleur = 4
        If couleur1 = "coul61_4g" Then couleur = 3
        If couleur1 = "coul61_4d" Then couleur = 4
        If couleur1 = "coul61_4h" Then couleur = 2
        If couleur1 = "coul61_6g" Then couleur = 4
        If couleur1 = "coul61_6d" Then couleur = 2
        If couleur1 = "coul61_6h" Then couleur = 3
        ' From here on the block covers positions 1, 3 and 5 for the same 61 triangles, with b in
        ' place of h. The turn runs the other way round the letters. From position 1 to position
        ' 3, g takes b's colour, d takes g's and b takes d's, and position 5 repeats that step.
        ' For triangle 1, position 1 gives g3 d2 b1, position 3 gives g1 d3 b2 and position 5
        ' gives g2 d1 b3. Every triangle uses the same three colours at its odd positions as at
        ' its even ones, so here too colour 4 appears only from triangle 41.
        If couleur1 = "coul1_1g" Then couleur = 3 ' --------- 2 - 1
        ' d at an odd position always gives the same colour as d at the even position just after
        ' it. "coul1_1d" and "coul1_2d" both give 2, "coul1_3d" and "coul1_4d" both give 3, and
        ' "coul1_5d" and "coul1_6d" both give 1.
        If couleur1 = "coul1_1d" Then couleur = 2
        ' b at an odd position matches h three positions on, counting past 6 back to 1. "coul1_1b"
        ' gives 1 like "coul1_4h", "coul1_3b" gives 2 like "coul1_6h", and "coul1_5b" gives 3 like
        ' "coul1_2h".
        If couleur1 = "coul1_1b" Then couleur = 1
        ' g at an odd position matches g at the even position just before it, with position 1
        ' pairing with position 6. "coul1_3g" gives 1 like "coul1_2g", "coul1_5g" gives 2 like
        ' "coul1_4g", and "coul1_1g" gives 3 like "coul1_6g".
        If couleur1 = "coul1_3g" Then couleur = 1 ' --------- 4 - 3
        If couleur1 = "coul1_3d" Then couleur = 3
        If couleur1 = "coul1_3b" Then couleur = 2
        ' Reading down one side across positions 1, 3 and 5, g gives 3, 1 and 2, d gives 2, 3 and
        ' 1, and b gives 1, 2 and 3. As at the even positions, no side of one triangle repeats a
        ' colour among its odd positions.
        If couleur1 = "coul1_5g" Then couleur = 2 ' --------- 2 - 1
        If couleur1 = "coul1_5d" Then couleur = 1
        If couleur1 = "coul1_5b" Then couleur = 3
        ' Triangles 2, 3 and 4 repeat triangle 1's odd-position values exactly, as they do for the
        ' even positions.
        If couleur1 = "coul2_1g" Then couleur = 3 ' --------- 5 - 4
        ' "coul2_3b" takes y and gives 2. By the b rule it matches "coul2_6h", which also gives 2.
        If couleur1 = "coul2_1d" Then couleur = 2
        If couleur1 = "coul2_1b" Then couleur = 1
        If couleur1 = "coul2_3g" Then couleur = 1 ' --------- 3 - 5
        If couleur1 = "coul2_3d" Then couleur = 3
        If couleur1 = "coul2_3b" Then couleur = 2
        If couleur1 = "coul2_5g" Then couleur = 2 ' --------- 4 - 6
        If couleur1 = "coul2_5d" Then couleur = 1
        If couleur1 = "coul2_5b" Then couleur = 3
        ' "coul3_5b" takes z and gives 3, the colour of "coul3_2h", as position 5 counted three on
        ' wraps to position 2.
        If couleur1 = "coul3_1g" Then couleur = 3 ' --------- 6 - 7
        If couleur1 = "coul3_1d" Then couleur = 2
        If couleur1 = "coul3_1b" Then couleur = 1
        If couleur1 = "coul3_3g" Then couleur = 1 ' --------- 7 - 6
        If couleur1 = "coul3_3d" Then couleur = 3
        If couleur1 = "coul3_3b" Then couleur = 2
        If couleur1 = "coul3_5g" Then couleur = 2 ' --------- 6 - 5
        If couleur1 = "coul3_5d" Then couleur = 1
        If couleur1 = "coul3_5b" Then couleur = 3
        If couleur1 = "coul4_1g" Then couleur = 3 ' --------- 8 - 7
        If couleur1 = "coul4_1d" Then couleur = 2
        If couleur1 = "coul4_1b" Then couleur = 1
        If couleur1 = "coul4_3g" Then couleur = 1 ' --------- 9 - 8
        If couleur1 = "coul4_3d" Then couleur = 3
        If couleur1 = "coul4_3b" Then couleur = 2
        If couleur1 = "coul4_5g" Then couleur = 2 ' --------- 11 - 10
        If couleur1 = "coul4_5d" Then couleur = 1
        If couleur1 = "coul4_5b" Then couleur = 3
        ' Triangles 5 to 10 start position 1 at g2 d3 b1, followed by g1 d2 b3 at position 3 and
        ' g3 d1 b2 at position 5.
        If couleur1 = "coul5_1g" Then couleur = 2 ' --------- 16 - 15
        ' Triangle 5's position 1 comes straight from its position-2 row g1 d3 h2. g takes z = 2,
        ' d takes y = 3 and b takes x = 1, which matches the three lines here.
        If couleur1 = "coul5_1d" Then couleur = 3
        If couleur1 = "coul5_1b" Then couleur = 1
        If couleur1 = "coul5_3g" Then couleur = 1 ' --------- 14 - 11
        If couleur1 = "coul5_3d" Then couleur = 2
        If couleur1 = "coul5_3b" Then couleur = 3
        If couleur1 = "coul5_5g" Then couleur = 3 ' --------- 2 - 16
        If couleur1 = "coul5_5d" Then couleur = 1
        If couleur1 = "coul5_5b" Then couleur = 2
        If couleur1 = "coul6_1g" Then couleur = 2 ' --------- 15 - 12
        If couleur1 = "coul6_1d" Then couleur = 3
        If couleur1 = "coul6_1b" Then couleur = 1
        If couleur1 = "coul6_3g" Then couleur = 1 ' --------- 12 - 16
        If couleur1 = "coul6_3d" Then couleur = 2
        If couleur1 = "coul6_3b" Then couleur = 3
        If couleur1 = "coul6_5g" Then couleur = 3 ' --------- 10 - 9
        If couleur1 = "coul6_5d" Then couleur = 1
        If couleur1 = "coul6_5b" Then couleur = 2
        If couleur1 = "coul7_1g" Then couleur = 2 ' --------- 16 - 13
        If couleur1 = "coul7_1d" Then couleur = 3
        If couleur1 = "coul7_1b" Then couleur = 1
        If couleur1 = "coul7_3g" Then couleur = 1 ' --------- 9 - 15
        If couleur1 = "coul7_3d" Then couleur = 2
        If couleur1 = "coul7_3b" Then couleur = 3
        If couleur1 = "coul7_5g" Then couleur = 3 ' --------- 16 - 31
        If couleur1 = "coul7_5d" Then couleur = 1
        If couleur1 = "coul7_5b" Then couleur = 2
        ' "coul8_3b" takes y and gives 3. Triangle 8 has row 1 3 2, so this equals "coul5_3b" and
        ' the same key for every other triangle in that group.
        If couleur1 = "coul8_1g" Then couleur = 2 ' --------- 15 - 17
        If couleur1 = "coul8_1d" Then couleur = 3
        If couleur1 = "coul8_1b" Then couleur = 1
        If couleur1 = "coul8_3g" Then couleur = 1 ' --------- 12 - 18
        If couleur1 = "coul8_3d" Then couleur = 2
        If couleur1 = "coul8_3b" Then couleur = 3
        If couleur1 = "coul8_5g" Then couleur = 3 ' --------- 16 - 24
        If couleur1 = "coul8_5d" Then couleur = 1
        If couleur1 = "coul8_5b" Then couleur = 2
        If couleur1 = "coul9_1g" Then couleur = 2 ' --------- 17 - 15
        If couleur1 = "coul9_1d" Then couleur = 3
        If couleur1 = "coul9_1b" Then couleur = 1
        If couleur1 = "coul9_3g" Then couleur = 1 ' --------- 18 - 12
        If couleur1 = "coul9_3d" Then couleur = 2
        If couleur1 = "coul9_3b" Then couleur = 3
        If couleur1 = "coul9_5g" Then couleur = 3 ' --------- 8 - 16
        If couleur1 = "coul9_5d" Then couleur = 1
        If couleur1 = "coul9_5b" Then couleur = 2
        ' "coul10_5d" takes x and gives 1. It matches "coul10_6d", since d at position 5 repeats d
        ' at position 6.
        If couleur1 = "coul10_1g" Then couleur = 2 ' --------- 9 - 17
        If couleur1 = "coul10_1d" Then couleur = 3
        If couleur1 = "coul10_1b" Then couleur = 1
        If couleur1 = "coul10_3g" Then couleur = 1 ' --------- 19 - 9
        If couleur1 = "coul10_3d" Then couleur = 2
        If couleur1 = "coul10_3b" Then couleur = 3
        If couleur1 = "coul10_5g" Then couleur = 3 ' --------- 17 - 16
        If couleur1 = "coul10_5d" Then couleur = 1
        If couleur1 = "coul10_5b" Then couleur = 2
        ' Triangles 11 to 15 start position 1 at g1 d3 b2, followed by g2 d1 b3 and g3 d2 b1.
        If couleur1 = "coul11_1g" Then couleur = 1 ' --------- 35 - 9
        ' "coul11_3b" takes y and gives 3. Position 3 counted three on is position 6, and
        ' "coul11_6h" gives 3 as well.
        If couleur1 = "coul11_1d" Then couleur = 3
        If couleur1 = "coul11_1b" Then couleur = 2
        If couleur1 = "coul11_3g" Then couleur = 2 ' --------- 17 - 9
        If couleur1 = "coul11_3d" Then couleur = 1
        If couleur1 = "coul11_3b" Then couleur = 3
        If couleur1 = "coul11_5g" Then couleur = 3 ' --------- 10 - 16
        If couleur1 = "coul11_5d" Then couleur = 2
        If couleur1 = "coul11_5b" Then couleur = 1
        If couleur1 = "coul12_1g" Then couleur = 1 ' --------- 2 - 6
        If couleur1 = "coul12_1d" Then couleur = 3
        If couleur1 = "coul12_1b" Then couleur = 2
        If couleur1 = "coul12_3g" Then couleur = 2 ' --------- 19 - 8
        If couleur1 = "coul12_3d" Then couleur = 1
        If couleur1 = "coul12_3b" Then couleur = 3
        If couleur1 = "coul12_5g" Then couleur = 3 ' --------- 12 - 16
        If couleur1 = "coul12_5d" Then couleur = 2
        If couleur1 = "coul12_5b" Then couleur = 1
        ' With triangle 13's row 2 3 1, "coul13_5d" takes x and gives 2, the same as "coul13_6d"
        ' in the first half.
        If couleur1 = "coul13_1g" Then couleur = 1 ' --------- 19 - 21
        If couleur1 = "coul13_1d" Then couleur = 3
        If couleur1 = "coul13_1b" Then couleur = 2
        If couleur1 = "coul13_3g" Then couleur = 2 ' --------- 19 - 11
        If couleur1 = "coul13_3d" Then couleur = 1
        If couleur1 = "coul13_3b" Then couleur = 3
        If couleur1 = "coul13_5g" Then couleur = 3 ' --------- 22 - 27
        If couleur1 = "coul13_5d" Then couleur = 2
        If couleur1 = "coul13_5b" Then couleur = 1
        If couleur1 = "coul14_1g" Then couleur = 1 ' --------- 20 - 9
        If couleur1 = "coul14_1d" Then couleur = 3
        If couleur1 = "coul14_1b" Then couleur = 2
        If couleur1 = "coul14_3g" Then couleur = 2 ' --------- 21 - 27
        If couleur1 = "coul14_3d" Then couleur = 1
        If couleur1 = "coul14_3b" Then couleur = 3
        If couleur1 = "coul14_5g" Then couleur = 3 ' --------- 11 - 17
        If couleur1 = "coul14_5d" Then couleur = 2
        If couleur1 = "coul14_5b" Then couleur = 1
        If couleur1 = "coul15_1g" Then couleur = 1 ' --------- 34 - 21
        If couleur1 = "coul15_1d" Then couleur = 3
        If couleur1 = "coul15_1b" Then couleur = 2
        If couleur1 = "coul15_3g" Then couleur = 2 ' --------- 22 - 20
        If couleur1 = "coul15_3d" Then couleur = 1
        If couleur1 = "coul15_3b" Then couleur = 3
        If couleur1 = "coul15_5g" Then couleur = 3 ' --------- 23 - 27
        If couleur1 = "coul15_5d" Then couleur = 2
        If couleur1 = "coul15_5b" Then couleur = 1
        ' Triangles 16 to 32 go back to the odd-position rows of triangles 5 to 10. Their even
        ' positions also copy triangles 5 to 10, so each of these triangles matches triangle 5 on
        ' all eighteen keys.
        If couleur1 = "coul16_1g" Then couleur = 2 ' --------- 6 - 14
        ' "coul16_1g" takes z and gives 2. Position 1 pairs with position 6 for side g, so
        ' "coul16_6g" also gives 2.
        If couleur1 = "coul16_1d" Then couleur = 3
        If couleur1 = "coul16_1b" Then couleur = 1
        If couleur1 = "coul16_3g" Then couleur = 1 ' --------- 3 - 22
        If couleur1 = "coul16_3d" Then couleur = 2
        If couleur1 = "coul16_3b" Then couleur = 3
        If couleur1 = "coul16_5g" Then couleur = 3 ' --------- 27 - 28
        If couleur1 = "coul16_5d" Then couleur = 1
        If couleur1 = "coul16_5b" Then couleur = 2
        If couleur1 = "coul17_1g" Then couleur = 2 ' --------- 10 - 9
        If couleur1 = "coul17_1d" Then couleur = 3
        If couleur1 = "coul17_1b" Then couleur = 1
        If couleur1 = "coul17_3g" Then couleur = 1 ' --------- 11 - 13
        If couleur1 = "coul17_3d" Then couleur = 2
        If couleur1 = "coul17_3b" Then couleur = 3
        If couleur1 = "coul17_5g" Then couleur = 3 ' --------- 22 - 21
        If couleur1 = "coul17_5d" Then couleur = 1
        If couleur1 = "coul17_5b" Then couleur = 2
        If couleur1 = "coul18_1g" Then couleur = 2 ' --------- 26 - 33
        If couleur1 = "coul18_1d" Then couleur = 3
        If couleur1 = "coul18_1b" Then couleur = 1
        If couleur1 = "coul18_3g" Then couleur = 1 ' --------- 12 - 22
        If couleur1 = "coul18_3d" Then couleur = 2
        If couleur1 = "coul18_3b" Then couleur = 3
        If couleur1 = "coul18_5g" Then couleur = 3 ' --------- 28 - 35
        If couleur1 = "coul18_5d" Then couleur = 1
        If couleur1 = "coul18_5b" Then couleur = 2
        If couleur1 = "coul19_1g" Then couleur = 2 ' --------- 7 - 16
        If couleur1 = "coul19_1d" Then couleur = 3
        If couleur1 = "coul19_1b" Then couleur = 1
        If couleur1 = "coul19_3g" Then couleur = 1 ' --------- 29 - 16
        If couleur1 = "coul19_3d" Then couleur = 2
        If couleur1 = "coul19_3b" Then couleur = 3
        If couleur1 = "coul19_5g" Then couleur = 3 ' --------- 17 - 22
        If couleur1 = "coul19_5d" Then couleur = 1
        If couleur1 = "coul19_5b" Then couleur = 2
        If couleur1 = "coul20_1g" Then couleur = 2 ' --------- 13 - 9
        If couleur1 = "coul20_1d" Then couleur = 3
        If couleur1 = "coul20_1b" Then couleur = 1
        If couleur1 = "coul20_3g" Then couleur = 1 ' --------- 15 - 24
        If couleur1 = "coul20_3d" Then couleur = 2
        If couleur1 = "coul20_3b" Then couleur = 3
        If couleur1 = "coul20_5g" Then couleur = 3 ' --------- 19 - 21
        If couleur1 = "coul20_5d" Then couleur = 1
        If couleur1 = "coul20_5b" Then couleur = 2
        ' "coul21_5b" takes z and gives 2, matching "coul21_2h". Both hold the position-2 h colour
        ' of row 1 3 2.
        If couleur1 = "coul21_1g" Then couleur = 2 ' --------- 18 - 19
        If couleur1 = "coul21_1d" Then couleur = 3
        If couleur1 = "coul21_1b" Then couleur = 1
        If couleur1 = "coul21_3g" Then couleur = 1 ' --------- 16 - 23
        If couleur1 = "coul21_3d" Then couleur = 2
        If couleur1 = "coul21_3b" Then couleur = 3
        If couleur1 = "coul21_5g" Then couleur = 3 ' --------- 14 - 12
        If couleur1 = "coul21_5d" Then couleur = 1
        If couleur1 = "coul21_5b" Then couleur = 2
        If couleur1 = "coul22_1g" Then couleur = 2 ' --------- 12 - 23
        If couleur1 = "coul22_1d" Then couleur = 3
        If couleur1 = "coul22_1b" Then couleur = 1
        If couleur1 = "coul22_3g" Then couleur = 1 ' --------- 24 - 5
        If couleur1 = "coul22_3d" Then couleur = 2
        If couleur1 = "coul22_3b" Then couleur = 3
        If couleur1 = "coul22_5g" Then couleur = 3 ' --------- 8 - 14
        If couleur1 = "coul22_5d" Then couleur = 1
        If couleur1 = "coul22_5b" Then couleur = 2
        If couleur1 = "coul23_1g" Then couleur = 2 ' --------- 33 - 10
        If couleur1 = "coul23_1d" Then couleur = 3
        If couleur1 = "coul23_1b" Then couleur = 1
        If couleur1 = "coul23_3g" Then couleur = 1 ' --------- 27 - 11
        If couleur1 = "coul23_3d" Then couleur = 2
        If couleur1 = "coul23_3b" Then couleur = 3
        If couleur1 = "coul23_5g" Then couleur = 3 ' --------- 27 - 32
        If couleur1 = "coul23_5d" Then couleur = 1
        If couleur1 = "coul23_5b" Then couleur = 2
        ' "coul24_3d" takes z and gives 2, the same as "coul24_4d", since d at an odd position
        ' repeats the even position after it.
        If couleur1 = "coul24_1g" Then couleur = 2 ' --------- 10 - 6
        If couleur1 = "coul24_1d" Then couleur = 3
        If couleur1 = "coul24_1b" Then couleur = 1
        If couleur1 = "coul24_3g" Then couleur = 1 ' --------- 27 - 3
        If couleur1 = "coul24_3d" Then couleur = 2
        If couleur1 = "coul24_3b" Then couleur = 3
        If couleur1 = "coul24_5g" Then couleur = 3 ' --------- 7 - 31
        If couleur1 = "coul24_5d" Then couleur = 1
        If couleur1 = "coul24_5b" Then couleur = 2
        If couleur1 = "coul25_1g" Then couleur = 2 ' --------- 32 - 33
        If couleur1 = "coul25_1d" Then couleur = 3
        If couleur1 = "coul25_1b" Then couleur = 1
        If couleur1 = "coul25_3g" Then couleur = 1 ' --------- 15 - 19
        If couleur1 = "coul25_3d" Then couleur = 2
        If couleur1 = "coul25_3b" Then couleur = 3
        If couleur1 = "coul25_5g" Then couleur = 3 ' --------- 9 - 27
        If couleur1 = "coul25_5d" Then couleur = 1
        If couleur1 = "coul25_5b" Then couleur = 2
        If couleur1 = "coul26_1g" Then couleur = 2 ' --------- 18 - 9
        If couleur1 = "coul26_1d" Then couleur = 3
        If couleur1 = "coul26_1b" Then couleur = 1
        If couleur1 = "coul26_3g" Then couleur = 1 ' --------- 35 - 19
        If couleur1 = "coul26_3d" Then couleur = 2
        If couleur1 = "coul26_3b" Then couleur = 3
        If couleur1 = "coul26_5g" Then couleur = 3 ' --------- 4 - 13
        If couleur1 = "coul26_5d" Then couleur = 1
        If couleur1 = "coul26_5b" Then couleur = 2
        If couleur1 = "coul27_1g" Then couleur = 2 ' --------- 34 - 9
        If couleur1 = "coul27_1d" Then couleur = 3
        If couleur1 = "coul27_1b" Then couleur = 1
        If couleur1 = "coul27_3g" Then couleur = 1 ' --------- 26 - 8
        If couleur1 = "coul27_3d" Then couleur = 2
        If couleur1 = "coul27_3b" Then couleur = 3
        If couleur1 = "coul27_5g" Then couleur = 3 ' --------- 19 - 37
        If couleur1 = "coul27_5d" Then couleur = 1
        If couleur1 = "coul27_5b" Then couleur = 2
        If couleur1 = "coul28_1g" Then couleur = 2 ' --------- 20 - 18
        If couleur1 = "coul28_1d" Then couleur = 3
        If couleur1 = "coul28_1b" Then couleur = 1
        If couleur1 = "coul28_3g" Then couleur = 1 ' --------- 22 - 36
        If couleur1 = "coul28_3d" Then couleur = 2
        If couleur1 = "coul28_3b" Then couleur = 3
        If couleur1 = "coul28_5g" Then couleur = 3 ' --------- 3 - 10
        If couleur1 = "coul28_5d" Then couleur = 1
        If couleur1 = "coul28_5b" Then couleur = 2
        If couleur1 = "coul29_1g" Then couleur = 2 ' --------- 28 - 33
        If couleur1 = "coul29_1d" Then couleur = 3
        If couleur1 = "coul29_1b" Then couleur = 1
        If couleur1 = "coul29_3g" Then couleur = 1 ' --------- 18 - 6
        If couleur1 = "coul29_3d" Then couleur = 2
        If couleur1 = "coul29_3b" Then couleur = 3
        If couleur1 = "coul29_5g" Then couleur = 3 ' --------- 25 - 35
        If couleur1 = "coul29_5d" Then couleur = 1
        If couleur1 = "coul29_5b" Then couleur = 2
        If couleur1 = "coul30_1g" Then couleur = 2 ' --------- 36 - 35
        If couleur1 = "coul30_1d" Then couleur = 3
        If couleur1 = "coul30_1b" Then couleur = 1
        If couleur1 = "coul30_3g" Then couleur = 1 ' --------- 8 - 13
        If couleur1 = "coul30_3d" Then couleur = 2
        If couleur1 = "coul30_3b" Then couleur = 3
        If couleur1 = "coul30_5g" Then couleur = 3 ' --------- 14 - 1
        If couleur1 = "coul30_5d" Then couleur = 1
        If couleur1 = "coul30_5b" Then couleur = 2
        If couleur1 = "coul31_1g" Then couleur = 2 ' --------- 33 - 30
        If couleur1 = "coul31_1d" Then couleur = 3
        If couleur1 = "coul31_1b" Then couleur = 1
        If couleur1 = "coul31_3g" Then couleur = 1 ' --------- 7 - 21
        If couleur1 = "coul31_3d" Then couleur = 2
        If couleur1 = "coul31_3b" Then couleur = 3
        If couleur1 = "coul31_5g" Then couleur = 3 ' --------- 25 - 36
        If couleur1 = "coul31_5d" Then couleur = 1
        If couleur1 = "coul31_5b" Then couleur = 2
        ' "coul32_1b" takes x and gives 1, matching "coul32_4h". It is the last odd-position key
        ' of the 1 3 2 run.
        If couleur1 = "coul32_1g" Then couleur = 2 ' --------- 31 - 5
        If couleur1 = "coul32_1d" Then couleur = 3
        If couleur1 = "coul32_1b" Then couleur = 1
        If couleur1 = "coul32_3g" Then couleur = 1 ' --------- 14 - 6
        If couleur1 = "coul32_3d" Then couleur = 2
        If couleur1 = "coul32_3b" Then couleur = 3
        If couleur1 = "coul32_5g" Then couleur = 3 ' --------- 23 - 1
        If couleur1 = "coul32_5d" Then couleur = 1
        If couleur1 = "coul32_5b" Then couleur = 2
        ' Triangles 33 to 40 copy the odd-position rows of triangles 11 to 15. Together with their
        ' even positions, each of them matches triangle 11 on all eighteen keys.
        If couleur1 = "coul33_1g" Then couleur = 1 ' --------- 20 - 5
        ' By the shift rule, triangle 33's odd positions equal triangle 1's two positions higher.
        ' "coul33_1g" gives 1 like "coul1_3g", and "coul33_5b" gives 1 like "coul1_1b".
        If couleur1 = "coul33_1d" Then couleur = 3
        If couleur1 = "coul33_1b" Then couleur = 2
        If couleur1 = "coul33_3g" Then couleur = 2 ' --------- 21 - 31
        If couleur1 = "coul33_3d" Then couleur = 1
        If couleur1 = "coul33_3b" Then couleur = 3
        If couleur1 = "coul33_5g" Then couleur = 3 ' --------- 9 - 35
        If couleur1 = "coul33_5d" Then couleur = 2
        If couleur1 = "coul33_5b" Then couleur = 1
        If couleur1 = "coul34_1g" Then couleur = 1 ' --------- 18 - 4
        If couleur1 = "coul34_1d" Then couleur = 3
        If couleur1 = "coul34_1b" Then couleur = 2
        If couleur1 = "coul34_3g" Then couleur = 2 ' --------- 15 - 31
        If couleur1 = "coul34_3d" Then couleur = 1
        If couleur1 = "coul34_3b" Then couleur = 3
        If couleur1 = "coul34_5g" Then couleur = 3 ' --------- 2 - 33
        If couleur1 = "coul34_5d" Then couleur = 2
        If couleur1 = "coul34_5b" Then couleur = 1
        If couleur1 = "coul35_1g" Then couleur = 1 ' --------- 29 - 14
        If couleur1 = "coul35_1d" Then couleur = 3
        If couleur1 = "coul35_1b" Then couleur = 2
        If couleur1 = "coul35_3g" Then couleur = 2 ' --------- 9 - 21
        If couleur1 = "coul35_3d" Then couleur = 1
        If couleur1 = "coul35_3b" Then couleur = 3
        If couleur1 = "coul35_5g" Then couleur = 3 ' --------- 22 - 4
        If couleur1 = "coul35_5d" Then couleur = 2
        If couleur1 = "coul35_5b" Then couleur = 1
        If couleur1 = "coul36_1g" Then couleur = 1 ' --------- 24 - 2
        If couleur1 = "coul36_1d" Then couleur = 3
        If couleur1 = "coul36_1b" Then couleur = 2
        If couleur1 = "coul36_3g" Then couleur = 2 ' --------- 36 - 29
        If couleur1 = "coul36_3d" Then couleur = 1
        If couleur1 = "coul36_3b" Then couleur = 3
        If couleur1 = "coul36_5g" Then couleur = 3 ' --------- 24 - 9
        If couleur1 = "coul36_5d" Then couleur = 2
        If couleur1 = "coul36_5b" Then couleur = 1
        If couleur1 = "coul37_1g" Then couleur = 1 ' --------- 16 - 20
        If couleur1 = "coul37_1d" Then couleur = 3
        If couleur1 = "coul37_1b" Then couleur = 2
        If couleur1 = "coul37_3g" Then couleur = 2 ' --------- 25 - 28
        If couleur1 = "coul37_3d" Then couleur = 1
        If couleur1 = "coul37_3b" Then couleur = 3
        If couleur1 = "coul37_5g" Then couleur = 3 ' --------- 13 - 32
        If couleur1 = "coul37_5d" Then couleur = 2
        If couleur1 = "coul37_5b" Then couleur = 1
        If couleur1 = "coul38_1g" Then couleur = 1 ' --------- 18 - 26
        If couleur1 = "coul38_1d" Then couleur = 3
        If couleur1 = "coul38_1b" Then couleur = 2
        If couleur1 = "coul38_3g" Then couleur = 2 ' --------- 17 - 34
        If couleur1 = "coul38_3d" Then couleur = 1
        If couleur1 = "coul38_3b" Then couleur = 3
        If couleur1 = "coul38_5g" Then couleur = 3 ' --------- 22 - 20
        If couleur1 = "coul38_5d" Then couleur = 2
        If couleur1 = "coul38_5b" Then couleur = 1
        If couleur1 = "coul39_1g" Then couleur = 1 ' --------- 5 - 35
        If couleur1 = "coul39_1d" Then couleur = 3
        If couleur1 = "coul39_1b" Then couleur = 2
        If couleur1 = "coul39_3g" Then couleur = 2 ' --------- 24 - 7
        If couleur1 = "coul39_3d" Then couleur = 1
        If couleur1 = "coul39_3b" Then couleur = 3
        If couleur1 = "coul39_5g" Then couleur = 3 ' --------- 4 - 25
        If couleur1 = "coul39_5d" Then couleur = 2
        If couleur1 = "coul39_5b" Then couleur = 1
        ' "coul40_5b" takes z and gives 1. It is the last key in the table whose triangle has no
        ' colour 4.
        If couleur1 = "coul40_1g" Then couleur = 1 ' --------- 14 - 36
        If couleur1 = "coul40_1d" Then couleur = 3
        If couleur1 = "coul40_1b" Then couleur = 2
        If couleur1 = "coul40_3g" Then couleur = 2 ' --------- 2 - 31
        If couleur1 = "coul40_3d" Then couleur = 1
        If couleur1 = "coul40_3b" Then couleur = 3
        If couleur1 = "coul40_5g" Then couleur = 3 ' --------- 13 - 17
        If couleur1 = "coul40_5d" Then couleur = 2
        If couleur1 = "coul40_5b" Then couleur = 1
        ' Triangles 41 to 47 give g4 d2 b1, then g1 d4 b2, then g2 d1 b4, using the same 1, 2, 4
        ' set as their even positions. "coul41_1g" gives 4, and so does "coul41_3d", because d
        ' takes the colour g held one position earlier.
        If couleur1 = "coul41_1g" Then couleur = 4 ' --------- 1 - 13
        ' "coul41_5b" gives 4, the same as "coul41_2h", because b at position 5 repeats h three
        ' positions on. That is also why b at position 5 is one of the six places where colour 4
        ' lands.
        If couleur1 = "coul41_1d" Then couleur = 2
        If couleur1 = "coul41_1b" Then couleur = 1
        If couleur1 = "coul41_3g" Then couleur = 1 ' --------- 26 - 13
        If couleur1 = "coul41_3d" Then couleur = 4
        If couleur1 = "coul41_3b" Then couleur = 2
        If couleur1 = "coul41_5g" Then couleur = 2 ' --------- 13 - 5
        If couleur1 = "coul41_5d" Then couleur = 1
        If couleur1 = "coul41_5b" Then couleur = 4
        If couleur1 = "coul42_1g" Then couleur = 4 ' --------- 27 - 20
        If couleur1 = "coul42_1d" Then couleur = 2
        If couleur1 = "coul42_1b" Then couleur = 1
        If couleur1 = "coul42_3g" Then couleur = 1 ' --------- 10 - 34
        If couleur1 = "coul42_3d" Then couleur = 4
        If couleur1 = "coul42_3b" Then couleur = 2
        If couleur1 = "coul42_5g" Then couleur = 2 ' --------- 9 - 33
        If couleur1 = "coul42_5d" Then couleur = 1
        If couleur1 = "coul42_5b" Then couleur = 4
        If couleur1 = "coul43_1g" Then couleur = 4 ' --------- 32 - 7
        If couleur1 = "coul43_1d" Then couleur = 2
        If couleur1 = "coul43_1b" Then couleur = 1
        If couleur1 = "coul43_3g" Then couleur = 1 ' --------- 13 - 4
        If couleur1 = "coul43_3d" Then couleur = 4
        If couleur1 = "coul43_3b" Then couleur = 2
        If couleur1 = "coul43_5g" Then couleur = 2 ' --------- 20 - 32
        If couleur1 = "coul43_5d" Then couleur = 1
        If couleur1 = "coul43_5b" Then couleur = 4
        ' "coul44_3b" takes y and gives 2, matching "coul44_6h" in the first half.
        If couleur1 = "coul44_1g" Then couleur = 4 ' --------- 4 - 27
        If couleur1 = "coul44_1d" Then couleur = 2
        If couleur1 = "coul44_1b" Then couleur = 1
        If couleur1 = "coul44_3g" Then couleur = 1 ' --------- 33 - 5
        If couleur1 = "coul44_3d" Then couleur = 4
        If couleur1 = "coul44_3b" Then couleur = 2
        If couleur1 = "coul44_5g" Then couleur = 2 ' --------- 13 - 30
        If couleur1 = "coul44_5d" Then couleur = 1
        If couleur1 = "coul44_5b" Then couleur = 4
        If couleur1 = "coul45_1g" Then couleur = 4 ' --------- 12 - 8
        If couleur1 = "coul45_1d" Then couleur = 2
        If couleur1 = "coul45_1b" Then couleur = 1
        If couleur1 = "coul45_3g" Then couleur = 1 ' --------- 22 - 11
        If couleur1 = "coul45_3d" Then couleur = 4
        If couleur1 = "coul45_3b" Then couleur = 2
        If couleur1 = "coul45_5g" Then couleur = 2 ' --------- 31 - 20
        If couleur1 = "coul45_5d" Then couleur = 1
        If couleur1 = "coul45_5b" Then couleur = 4
        If couleur1 = "coul46_1g" Then couleur = 4 ' --------- 23 - 13
        If couleur1 = "coul46_1d" Then couleur = 2
        If couleur1 = "coul46_1b" Then couleur = 1
        If couleur1 = "coul46_3g" Then couleur = 1 ' --------- 15 - 21
        If couleur1 = "coul46_3d" Then couleur = 4
        If couleur1 = "coul46_3b" Then couleur = 2
        If couleur1 = "coul46_5g" Then couleur = 2 ' --------- 10 - 5
        If couleur1 = "coul46_5d" Then couleur = 1
        If couleur1 = "coul46_5b" Then couleur = 4
        If couleur1 = "coul47_1g" Then couleur = 4 ' --------- 11 - 12
        If couleur1 = "coul47_1d" Then couleur = 2
        If couleur1 = "coul47_1b" Then couleur = 1
        If couleur1 = "coul47_3g" Then couleur = 1 ' --------- 32 - 8
        If couleur1 = "coul47_3d" Then couleur = 4
        If couleur1 = "coul47_3b" Then couleur = 2
        If couleur1 = "coul47_5g" Then couleur = 2 ' --------- 22 - 34
        If couleur1 = "coul47_5d" Then couleur = 1
        If couleur1 = "coul47_5b" Then couleur = 4
        ' Triangles 48 to 54 give g4 d3 b1, then g1 d4 b3, then g3 d1 b4. Colour 2 never appears,
        ' matching their even positions.
        If couleur1 = "coul48_1g" Then couleur = 4 ' --------- 31 - 29
        ' "coul48_1g" gives 4, like "coul48_6g", since g at position 1 pairs with g at position 6.
        If couleur1 = "coul48_1d" Then couleur = 3
        If couleur1 = "coul48_1b" Then couleur = 1
        If couleur1 = "coul48_3g" Then couleur = 1 ' --------- 13 - 30
        If couleur1 = "coul48_3d" Then couleur = 4
        If couleur1 = "coul48_3b" Then couleur = 3
        If couleur1 = "coul48_5g" Then couleur = 3 ' --------- 34 - 27
        If couleur1 = "coul48_5d" Then couleur = 1
        If couleur1 = "coul48_5b" Then couleur = 4
        If couleur1 = "coul49_1g" Then couleur = 4 ' --------- 35 - 17
        If couleur1 = "coul49_1d" Then couleur = 3
        If couleur1 = "coul49_1b" Then couleur = 1
        If couleur1 = "coul49_3g" Then couleur = 1 ' --------- 21 - 18
        If couleur1 = "coul49_3d" Then couleur = 4
        If couleur1 = "coul49_3b" Then couleur = 3
        If couleur1 = "coul49_5g" Then couleur = 3 ' --------- 11 - 23
        If couleur1 = "coul49_5d" Then couleur = 1
        If couleur1 = "coul49_5b" Then couleur = 4
        If couleur1 = "coul50_1g" Then couleur = 4 ' --------- 3 - 24
        If couleur1 = "coul50_1d" Then couleur = 3
        If couleur1 = "coul50_1b" Then couleur = 1
        If couleur1 = "coul50_3g" Then couleur = 1 ' --------- 8 - 1
        If couleur1 = "coul50_3d" Then couleur = 4
        If couleur1 = "coul50_3b" Then couleur = 3
        If couleur1 = "coul50_5g" Then couleur = 3 ' --------- 29 - 19
        If couleur1 = "coul50_5d" Then couleur = 1
        If couleur1 = "coul50_5b" Then couleur = 4
        ' "coul51_5d" takes x and gives 1, matching "coul51_6d". Triangle 51's row is 1 3 4.
        If couleur1 = "coul51_1g" Then couleur = 4 ' --------- 29 - 21
        If couleur1 = "coul51_1d" Then couleur = 3
        If couleur1 = "coul51_1b" Then couleur = 1
        If couleur1 = "coul51_3g" Then couleur = 1 ' --------- 6 - 18
        If couleur1 = "coul51_3d" Then couleur = 4
        If couleur1 = "coul51_3b" Then couleur = 3
        If couleur1 = "coul51_5g" Then couleur = 3 ' --------- 23 - 30
        If couleur1 = "coul51_5d" Then couleur = 1
        If couleur1 = "coul51_5b" Then couleur = 4
        If couleur1 = "coul52_1g" Then couleur = 4 ' --------- 21 - 4
        If couleur1 = "coul52_1d" Then couleur = 3
        If couleur1 = "coul52_1b" Then couleur = 1
        If couleur1 = "coul52_3g" Then couleur = 1 ' --------- 6 - 18
        If couleur1 = "coul52_3d" Then couleur = 4
        If couleur1 = "coul52_3b" Then couleur = 3
        If couleur1 = "coul52_5g" Then couleur = 3 ' --------- 1 - 19
        If couleur1 = "coul52_5d" Then couleur = 1
        If couleur1 = "coul52_5b" Then couleur = 4
        If couleur1 = "coul53_1g" Then couleur = 4 ' --------- 12 - 18
        If couleur1 = "coul53_1d" Then couleur = 3
        If couleur1 = "coul53_1b" Then couleur = 1
        If couleur1 = "coul53_3g" Then couleur = 1 ' --------- 8 - 26
        If couleur1 = "coul53_3d" Then couleur = 4
        If couleur1 = "coul53_3b" Then couleur = 3
        If couleur1 = "coul53_5g" Then couleur = 3 ' --------- 23 - 15
        If couleur1 = "coul53_5d" Then couleur = 1
        If couleur1 = "coul53_5b" Then couleur = 4
        If couleur1 = "coul54_1g" Then couleur = 4 ' --------- 10 - 12
        If couleur1 = "coul54_1d" Then couleur = 3
        If couleur1 = "coul54_1b" Then couleur = 1
        If couleur1 = "coul54_3g" Then couleur = 1 ' --------- 13 - 14
        If couleur1 = "coul54_3d" Then couleur = 4
        If couleur1 = "coul54_3b" Then couleur = 3
        If couleur1 = "coul54_5g" Then couleur = 3 ' --------- 8 - 20
        If couleur1 = "coul54_5d" Then couleur = 1
        If couleur1 = "coul54_5b" Then couleur = 4
        ' Triangles 55 to 61 give g4 d3 b2, then g2 d4 b3, then g3 d2 b4. Colour 1 never appears.
        ' Triangle 61 is the highest number handled here. A key for triangle 62 or above, for
        ' triangle 0, or for a position outside 1 to 6 leaves couleur unchanged.
        If couleur1 = "coul55_1g" Then couleur = 4 ' --------- 28 - 6
        ' Triangle 55 differs from triangle 48 in its odd positions only at b of 1, g of 3 and d
        ' of 5. These give 2 here where triangle 48 gives 1, and the other six odd keys agree.
        If couleur1 = "coul55_1d" Then couleur = 3
        If couleur1 = "coul55_1b" Then couleur = 2
        If couleur1 = "coul55_3g" Then couleur = 2 ' --------- 29 - 11
        If couleur1 = "coul55_3d" Then couleur = 4
        If couleur1 = "coul55_3b" Then couleur = 3
        If couleur1 = "coul55_5g" Then couleur = 3 ' --------- 19 - 25
        If couleur1 = "coul55_5d" Then couleur = 2
        If couleur1 = "coul55_5b" Then couleur = 4
        If couleur1 = "coul56_1g" Then couleur = 4 ' --------- 32 - 7
        If couleur1 = "coul56_1d" Then couleur = 3
        If couleur1 = "coul56_1b" Then couleur = 2
        If couleur1 = "coul56_3g" Then couleur = 2 ' --------- 35 - 5
        If couleur1 = "coul56_3d" Then couleur = 4
        If couleur1 = "coul56_3b" Then couleur = 3
        If couleur1 = "coul56_5g" Then couleur = 3 ' --------- 13 - 6
        If couleur1 = "coul56_5d" Then couleur = 2
        If couleur1 = "coul56_5b" Then couleur = 4
        If couleur1 = "coul57_1g" Then couleur = 4 ' --------- 20 - 36
        If couleur1 = "coul57_1d" Then couleur = 3
        If couleur1 = "coul57_1b" Then couleur = 2
        If couleur1 = "coul57_3g" Then couleur = 2 ' --------- 31 - 9
        If couleur1 = "coul57_3d" Then couleur = 4
        If couleur1 = "coul57_3b" Then couleur = 3
        If couleur1 = "coul57_5g" Then couleur = 3 ' --------- 30 - 10
        If couleur1 = "coul57_5d" Then couleur = 2
        If couleur1 = "coul57_5b" Then couleur = 4
        ' "coul58_3d" takes z and gives 4, like "coul58_4d", since d at position 3 repeats d at
        ' position 4.
        If couleur1 = "coul58_1g" Then couleur = 4 ' --------- 6 - 12
        If couleur1 = "coul58_1d" Then couleur = 3
        If couleur1 = "coul58_1b" Then couleur = 2
        If couleur1 = "coul58_3g" Then couleur = 2 ' --------- 15 - 31
        If couleur1 = "coul58_3d" Then couleur = 4
        If couleur1 = "coul58_3b" Then couleur = 3
        If couleur1 = "coul58_5g" Then couleur = 3 ' --------- 13 - 33
        If couleur1 = "coul58_5d" Then couleur = 2
        If couleur1 = "coul58_5b" Then couleur = 4
        If couleur1 = "coul59_1g" Then couleur = 4 ' --------- 18 - 8
        If couleur1 = "coul59_1d" Then couleur = 3
        If couleur1 = "coul59_1b" Then couleur = 2
        If couleur1 = "coul59_3g" Then couleur = 2 ' --------- 10 - 29
        If couleur1 = "coul59_3d" Then couleur = 4
        If couleur1 = "coul59_3b" Then couleur = 3
        If couleur1 = "coul59_5g" Then couleur = 3 ' --------- 23 - 2
        If couleur1 = "coul59_5d" Then couleur = 2
        If couleur1 = "coul59_5b" Then couleur = 4
        If couleur1 = "coul60_1g" Then couleur = 4 ' --------- 17 - 14
        If couleur1 = "coul60_1d" Then couleur = 3
        If couleur1 = "coul60_1b" Then couleur = 2
        If couleur1 = "coul60_3g" Then couleur = 2 ' --------- 34 - 36
        If couleur1 = "coul60_3d" Then couleur = 4
        If couleur1 = "coul60_3b" Then couleur = 3
        If couleur1 = "coul60_5g" Then couleur = 3 ' --------- 11 - 25
        If couleur1 = "coul60_5d" Then couleur = 2
        If couleur1 = "coul60_5b" Then couleur = 4
        ' Triangle 61 takes its values from row g2 d3 h4, so "coul61_5b" takes z and gives 4. It
        ' is the last of the 1098 tests, and after it couleur holds whatever the single matching
        ' line set.
        If couleur1 = "coul61_1g" Then couleur = 4 ' --------- 28 - 34
        If couleur1 = "coul61_1d" Then couleur = 3
        If couleur1 = "coul61_1b" Then couleur = 2
        If couleur1 = "coul61_3g" Then couleur = 2 ' --------- 29 - 13
        If couleur1 = "coul61_3d" Then couleur = 4
        If couleur1 = "coul61_3b" Then couleur = 3
        If couleur1 = "coul61_5g" Then couleur = 3 ' --------- 7 - 18
        If couleur1 = "coul61_5d" Then couleur = 2
        If couleur1 = "coul61_5b" Then couleur = 4
    End Sub

End Class
