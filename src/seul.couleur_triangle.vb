' Turns a text code held in the form's couleur1 field into a colour number stored in its couleur
' field, using 1098 one-line If tests and no loop, array or other data. The tests sit in two
' sections. Codes whose number after the underscore is 2, 4 or 6 come first, then those whose
' number is 1, 3 or 5. Each section runs through pieces 1 to 61 in blocks of nine lines. All 61
' pieces follow piece 1's arrangement with the colours relabelled, so they fall into eight groups
' that share identical values. The routine reads and writes no state besides these two fields.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads the code held in couleur1 and leaves that side's colour number in couleur. Nothing is
    ''' passed in or returned, so couleur1 has to be set before the call and couleur read after it.
    ''' Codes have the form coulN_M plus one letter, with N from 1 to 61. An M of 2, 4 or 6 takes
    ''' the letters g, d or h, and an M of 1, 3 or 5 takes g, d or b, giving 61 × 18 = 1098 codes in
    ''' all. Every result is 1, 2, 3 or 4. Each test is a separate If rather than an ElseIf, so all
    ''' 1098 comparisons run on every call, even after a match. No code is listed twice, so at most
    ''' one assignment fires and the order of the lines does not change the result. If a code were
    ''' ever listed twice, the later line would win. A code that is not listed, such as coul62_2g or
    ''' coul1_2b, assigns nothing, so couleur keeps whatever value it held before the call.
    ''' </summary>
    Sub couleur_triangle()

        ' This section covers codes ending in 2, 4 or 6. For each piece, the letters g, d and h of
        ' _2 carry three different colours. The _4 and _6 lines hold the same three values,
        ' shifted one place each time: _4g takes the _2d value, _4d takes the _2h value and _4h
        ' takes the _2g value, and _6 repeats that step starting from _4. Piece 1 has _2 = 1,2,3
        ' for g,d,h, which gives _4 = 2,3,1 and _6 = 3,1,2. Pieces 1 to 4 share exactly this
        ' table. Changing one piece's colours means editing all nine of its lines here and its
        ' nine lines in the 1, 3, 5 section so that both patterns still hold.
        If couleur1 = "coul1_2g" Then couleur = 1
        ' The test is whole-string equality, not a prefix match. So "coul11_2d" does not stop here
        ' even though it begins with "coul1"; it runs on to its own line in the piece 11 block and
        ' gets 3 there. A code without its final letter, such as "coul1_2", equals no listed
        ' string and assigns nothing.
        If couleur1 = "coul1_2d" Then couleur = 2
        ' Piece 1's even rows read g, d, h = 1,2,3, then 2,3,1, then 3,1,2, so every row holds
        ' colours 1, 2 and 3 once each. Changing a single value would leave one colour twice in
        ' its row. To keep each row a full set of three colours, an edit has to exchange two
        ' values within the row.
        If couleur1 = "coul1_2h" Then couleur = 3
        ' Worked trace: couleur1 = "coul1_4g" fails the three _2 tests above and sets couleur to 2
        ' on this line. It then fails every one of the remaining 1094 tests, so the caller reads
        ' 2.
        If couleur1 = "coul1_4g" Then couleur = 2
        If couleur1 = "coul1_4d" Then couleur = 3
        ' Reading down a letter instead of across a row shows the same property: g runs 1,2,3 over
        ' _2, _4 and _6, d runs 2,3,1 and h runs 3,1,2. Each colour therefore appears once per
        ' letter among the three even codes of a piece.
        If couleur1 = "coul1_4h" Then couleur = 1
        If couleur1 = "coul1_6g" Then couleur = 3
        ' Counting both sections, each of piece 1's six rows, _1 to _6, is a permutation of 1, 2
        ' and 3. So each of those colours is produced by exactly six of the piece's 18 codes. The
        ' same count holds for every piece, with that piece's own three colours.
        If couleur1 = "coul1_6d" Then couleur = 1
        If couleur1 = "coul1_6h" Then couleur = 2
        ' Piece 2's nine lines match piece 1's value for value, and pieces 3 and 4 do the same;
        ' only the number after "coul" changes. This table therefore lives in four copies here and
        ' four more in the odd section. All eight blocks must be edited together for the pieces to
        ' keep agreeing.
        If couleur1 = "coul2_2g" Then couleur = 1
        If couleur1 = "coul2_2d" Then couleur = 2
        If couleur1 = "coul2_2h" Then couleur = 3
        ' Worked trace: "coul2_4g" sets 2 here, the same value as "coul1_4g". The piece number
        ' never enters any calculation; each string simply has its own line.
        If couleur1 = "coul2_4g" Then couleur = 2
        If couleur1 = "coul2_4d" Then couleur = 3
        If couleur1 = "coul2_4h" Then couleur = 1
        If couleur1 = "coul2_6g" Then couleur = 3
        If couleur1 = "coul2_6d" Then couleur = 1
        If couleur1 = "coul2_6h" Then couleur = 2
        ' Worked trace: "coul3_6h" reaches this block's last line and sets 2, exactly as
        ' "coul1_6h" and "coul2_6h" do. Every block in this section keeps the order _2g, _2d, _2h,
        ' _4g, _4d, _4h, _6g, _6d, _6h.
        If couleur1 = "coul3_2g" Then couleur = 1
        If couleur1 = "coul3_2d" Then couleur = 2
        If couleur1 = "coul3_2h" Then couleur = 3
        If couleur1 = "coul3_4g" Then couleur = 2
        If couleur1 = "coul3_4d" Then couleur = 3
        If couleur1 = "coul3_4h" Then couleur = 1
        If couleur1 = "coul3_6g" Then couleur = 3
        If couleur1 = "coul3_6d" Then couleur = 1
        If couleur1 = "coul3_6h" Then couleur = 2
        ' Piece 4 closes the first group. That makes 4 pieces × 9 lines = 36 of this section's 549
        ' lines on the 1,2,3 table.
        If couleur1 = "coul4_2g" Then couleur = 1
        If couleur1 = "coul4_2d" Then couleur = 2
        If couleur1 = "coul4_2h" Then couleur = 3
        If couleur1 = "coul4_4g" Then couleur = 2
        If couleur1 = "coul4_4d" Then couleur = 3
        If couleur1 = "coul4_4h" Then couleur = 1
        If couleur1 = "coul4_6g" Then couleur = 3
        If couleur1 = "coul4_6d" Then couleur = 1
        If couleur1 = "coul4_6h" Then couleur = 2
        ' Pieces 5 to 10 use the table that starts at _2 = 1,3,2, so _4 is 3,2,1 and _6 is 2,1,3.
        ' Pieces 16 to 32 use the same table.
        If couleur1 = "coul5_2g" Then couleur = 1
        ' The table of pieces 5 to 10 is piece 1's table with colours 2 and 3 exchanged and 1 left
        ' in place. Piece 1's _4 row 2,3,1 becomes 3,2,1, and its _6 row 3,1,2 becomes 2,1,3. Each
        ' row still holds 1, 2 and 3 once.
        If couleur1 = "coul5_2d" Then couleur = 3
        If couleur1 = "coul5_2h" Then couleur = 2
        ' Worked trace: "coul5_4g" sets 3 on this line. Under piece 1's table the same position
        ' gives 2, and exchanging 2 with 3 turns it into 3.
        If couleur1 = "coul5_4g" Then couleur = 3
        If couleur1 = "coul5_4d" Then couleur = 2
        If couleur1 = "coul5_4h" Then couleur = 1
        If couleur1 = "coul5_6g" Then couleur = 2
        If couleur1 = "coul5_6d" Then couleur = 1
        If couleur1 = "coul5_6h" Then couleur = 3
        ' Piece 6 repeats piece 5 line for line, and pieces 7 to 10 do the same.
        If couleur1 = "coul6_2g" Then couleur = 1
        If couleur1 = "coul6_2d" Then couleur = 3
        If couleur1 = "coul6_2h" Then couleur = 2
        If couleur1 = "coul6_4g" Then couleur = 3
        If couleur1 = "coul6_4d" Then couleur = 2
        If couleur1 = "coul6_4h" Then couleur = 1
        ' Worked trace: "coul6_6g" gives 2 here, matching "coul5_6g". In piece 1's table the same
        ' position gives 3, which the 2-for-3 exchange turns into 2.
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
        ' Under this table colour 1 sits at _2g, _4h and _6d. So for pieces 5 to 10 each of the
        ' three letters yields 1 from exactly one of the even codes.
        If couleur1 = "coul8_2g" Then couleur = 1
        If couleur1 = "coul8_2d" Then couleur = 3
        If couleur1 = "coul8_2h" Then couleur = 2
        If couleur1 = "coul8_4g" Then couleur = 3
        If couleur1 = "coul8_4d" Then couleur = 2
        If couleur1 = "coul8_4h" Then couleur = 1
        If couleur1 = "coul8_6g" Then couleur = 2
        If couleur1 = "coul8_6d" Then couleur = 1
        If couleur1 = "coul8_6h" Then couleur = 3
        ' Worked trace: "coul9_2h" sets 2 here, while "coul1_2h" would give 3.
        If couleur1 = "coul9_2g" Then couleur = 1
        If couleur1 = "coul9_2d" Then couleur = 3
        If couleur1 = "coul9_2h" Then couleur = 2
        If couleur1 = "coul9_4g" Then couleur = 3
        If couleur1 = "coul9_4d" Then couleur = 2
        If couleur1 = "coul9_4h" Then couleur = 1
        If couleur1 = "coul9_6g" Then couleur = 2
        If couleur1 = "coul9_6d" Then couleur = 1
        If couleur1 = "coul9_6h" Then couleur = 3
        ' Piece 10 is the last piece of the first run of this table. The next block switches to a
        ' different table, and these same nine values return at piece 16.
        If couleur1 = "coul10_2g" Then couleur = 1
        If couleur1 = "coul10_2d" Then couleur = 3
        If couleur1 = "coul10_2h" Then couleur = 2
        If couleur1 = "coul10_4g" Then couleur = 3
        If couleur1 = "coul10_4d" Then couleur = 2
        If couleur1 = "coul10_4h" Then couleur = 1
        If couleur1 = "coul10_6g" Then couleur = 2
        If couleur1 = "coul10_6d" Then couleur = 1
        If couleur1 = "coul10_6h" Then couleur = 3
        ' Pieces 11 to 15 start from _2 = 2,3,1, which gives _4 = 3,1,2 and _6 = 1,2,3. Pieces 33
        ' to 40 use the same table.
        If couleur1 = "coul11_2g" Then couleur = 2
        ' The table of pieces 11 to 15 is piece 1's with every colour moved up one and 3 wrapping
        ' to 1: 1 becomes 2, 2 becomes 3 and 3 becomes 1. Piece 1's _2 row 1,2,3 thus becomes
        ' 2,3,1, and its _6 row 3,1,2 becomes 1,2,3.
        If couleur1 = "coul11_2d" Then couleur = 3
        If couleur1 = "coul11_2h" Then couleur = 1
        If couleur1 = "coul11_4g" Then couleur = 3
        If couleur1 = "coul11_4d" Then couleur = 1
        If couleur1 = "coul11_4h" Then couleur = 2
        ' Worked trace: "coul11_6g" sets 1 here. Piece 1's _6g is 3, and under this table 3 wraps
        ' round to 1.
        If couleur1 = "coul11_6g" Then couleur = 1
        If couleur1 = "coul11_6d" Then couleur = 2
        If couleur1 = "coul11_6h" Then couleur = 3
        ' Piece 12 copies piece 11 exactly, and pieces 13 to 15 do the same.
        If couleur1 = "coul12_2g" Then couleur = 2
        If couleur1 = "coul12_2d" Then couleur = 3
        If couleur1 = "coul12_2h" Then couleur = 1
        If couleur1 = "coul12_4g" Then couleur = 3
        If couleur1 = "coul12_4d" Then couleur = 1
        If couleur1 = "coul12_4h" Then couleur = 2
        If couleur1 = "coul12_6g" Then couleur = 1
        If couleur1 = "coul12_6d" Then couleur = 2
        If couleur1 = "coul12_6h" Then couleur = 3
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
        ' Worked trace: "coul14_4g" sets 3, the value piece 1 has at _6g. Its own 2 at _4g moves
        ' up one to 3.
        If couleur1 = "coul14_4g" Then couleur = 3
        If couleur1 = "coul14_4d" Then couleur = 1
        If couleur1 = "coul14_4h" Then couleur = 2
        If couleur1 = "coul14_6g" Then couleur = 1
        If couleur1 = "coul14_6d" Then couleur = 2
        If couleur1 = "coul14_6h" Then couleur = 3
        ' Piece 15 ends this run. Its table comes back unchanged at piece 33.
        If couleur1 = "coul15_2g" Then couleur = 2
        If couleur1 = "coul15_2d" Then couleur = 3
        If couleur1 = "coul15_2h" Then couleur = 1
        If couleur1 = "coul15_4g" Then couleur = 3
        If couleur1 = "coul15_4d" Then couleur = 1
        If couleur1 = "coul15_4h" Then couleur = 2
        If couleur1 = "coul15_6g" Then couleur = 1
        If couleur1 = "coul15_6d" Then couleur = 2
        If couleur1 = "coul15_6h" Then couleur = 3
        ' Pieces 16 to 32 return to the table of pieces 5 to 10 (1,3,2 / 3,2,1 / 2,1,3). Pieces 1
        ' to 40 only ever use colours 1, 2 and 3, so none of their codes produces 4.
        If couleur1 = "coul16_2g" Then couleur = 1
        ' Pieces 16 to 32 form the largest run, 17 pieces. Together with pieces 5 to 10, that puts
        ' 23 pieces on the 1,3,2 table, or 23 × 9 = 207 lines of this section.
        If couleur1 = "coul16_2d" Then couleur = 3
        If couleur1 = "coul16_2h" Then couleur = 2
        If couleur1 = "coul16_4g" Then couleur = 3
        If couleur1 = "coul16_4d" Then couleur = 2
        If couleur1 = "coul16_4h" Then couleur = 1
        If couleur1 = "coul16_6g" Then couleur = 2
        If couleur1 = "coul16_6d" Then couleur = 1
        If couleur1 = "coul16_6h" Then couleur = 3
        ' Worked trace: "coul17_2d" sets 3 here, the same value as "coul5_2d" and "coul6_2d".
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
        If couleur1 = "coul20_2g" Then couleur = 1
        If couleur1 = "coul20_2d" Then couleur = 3
        If couleur1 = "coul20_2h" Then couleur = 2
        If couleur1 = "coul20_4g" Then couleur = 3
        If couleur1 = "coul20_4d" Then couleur = 2
        If couleur1 = "coul20_4h" Then couleur = 1
        If couleur1 = "coul20_6g" Then couleur = 2
        If couleur1 = "coul20_6d" Then couleur = 1
        ' Worked trace: "coul20_6h" sets 3, as every piece on this table does at _6h.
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
        ' Colour 1 still sits at _2g, _4h and _6d in every block of this run, as it did for pieces
        ' 5 to 10.
        If couleur1 = "coul24_2g" Then couleur = 1
        If couleur1 = "coul24_2d" Then couleur = 3
        If couleur1 = "coul24_2h" Then couleur = 2
        If couleur1 = "coul24_4g" Then couleur = 3
        If couleur1 = "coul24_4d" Then couleur = 2
        If couleur1 = "coul24_4h" Then couleur = 1
        If couleur1 = "coul24_6g" Then couleur = 2
        If couleur1 = "coul24_6d" Then couleur = 1
        If couleur1 = "coul24_6h" Then couleur = 3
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
        ' Worked trace: "coul28_4d" sets 2. Piece 1's 3 at the same position becomes 2 under this
        ' table's exchange of 2 and 3.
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
        ' Piece 32 is the last block of this run; piece 33 switches back to the 2,3,1 table.
        If couleur1 = "coul32_2g" Then couleur = 1
        If couleur1 = "coul32_2d" Then couleur = 3
        If couleur1 = "coul32_2h" Then couleur = 2
        If couleur1 = "coul32_4g" Then couleur = 3
        If couleur1 = "coul32_4d" Then couleur = 2
        If couleur1 = "coul32_4h" Then couleur = 1
        If couleur1 = "coul32_6g" Then couleur = 2
        If couleur1 = "coul32_6d" Then couleur = 1
        If couleur1 = "coul32_6h" Then couleur = 3
        ' Pieces 33 to 40 use the table of pieces 11 to 15 again (2,3,1 / 3,1,2 / 1,2,3).
        If couleur1 = "coul33_2g" Then couleur = 2
        ' Pieces 33 to 40 put eight more pieces on this table. With pieces 11 to 15, that makes 13
        ' pieces and 13 × 9 = 117 lines of this section.
        If couleur1 = "coul33_2d" Then couleur = 3
        If couleur1 = "coul33_2h" Then couleur = 1
        If couleur1 = "coul33_4g" Then couleur = 3
        If couleur1 = "coul33_4d" Then couleur = 1
        If couleur1 = "coul33_4h" Then couleur = 2
        If couleur1 = "coul33_6g" Then couleur = 1
        If couleur1 = "coul33_6d" Then couleur = 2
        If couleur1 = "coul33_6h" Then couleur = 3
        If couleur1 = "coul34_2g" Then couleur = 2
        If couleur1 = "coul34_2d" Then couleur = 3
        If couleur1 = "coul34_2h" Then couleur = 1
        ' Worked trace: "coul34_4g" sets 3, the same as "coul11_4g".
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
        ' Under this table colour 1 sits at _2h, _4d and _6g, once per letter, just as it does for
        ' pieces 11 to 15.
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
        ' Piece 40 is the last piece whose even codes stay within 1 to 3. Together, 40 pieces × 9
        ' = 360 lines of this section never set 4.
        If couleur1 = "coul40_2g" Then couleur = 2
        If couleur1 = "coul40_2d" Then couleur = 3
        If couleur1 = "coul40_2h" Then couleur = 1
        If couleur1 = "coul40_4g" Then couleur = 3
        If couleur1 = "coul40_4d" Then couleur = 1
        If couleur1 = "coul40_4h" Then couleur = 2
        If couleur1 = "coul40_6g" Then couleur = 1
        If couleur1 = "coul40_6d" Then couleur = 2
        If couleur1 = "coul40_6h" Then couleur = 3
        ' Colour 4 first appears at piece 41. Pieces 41 to 47 use colours 1, 2 and 4: _2 is 1,2,4,
        ' _4 is 2,4,1 and _6 is 4,1,2, following the same one-place shift.
        If couleur1 = "coul41_2g" Then couleur = 1
        ' The table of pieces 41 to 47 is piece 1's with colour 3 replaced by 4 and nothing else
        ' moved. Colours 1 and 2 keep their places, and no code of these pieces produces 3.
        If couleur1 = "coul41_2d" Then couleur = 2
        ' Worked trace: "coul41_2h" sets 4 here, where "coul1_2h" gives 3.
        If couleur1 = "coul41_2h" Then couleur = 4
        If couleur1 = "coul41_4g" Then couleur = 2
        If couleur1 = "coul41_4d" Then couleur = 4
        If couleur1 = "coul41_4h" Then couleur = 1
        If couleur1 = "coul41_6g" Then couleur = 4
        If couleur1 = "coul41_6d" Then couleur = 1
        If couleur1 = "coul41_6h" Then couleur = 2
        ' Piece 42 copies piece 41, and pieces 43 to 47 do the same.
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
        ' Worked trace: "coul46_6g" sets 4. Piece 1's 3 at _6g becomes 4 under this table.
        If couleur1 = "coul46_6g" Then couleur = 4
        If couleur1 = "coul46_6d" Then couleur = 1
        If couleur1 = "coul46_6h" Then couleur = 2
        If couleur1 = "coul47_2g" Then couleur = 1
        If couleur1 = "coul47_2d" Then couleur = 2
        If couleur1 = "coul47_2h" Then couleur = 4
        If couleur1 = "coul47_4g" Then couleur = 2
        If couleur1 = "coul47_4d" Then couleur = 4
        If couleur1 = "coul47_4h" Then couleur = 1
        If couleur1 = "coul47_6g" Then couleur = 4
        If couleur1 = "coul47_6d" Then couleur = 1
        If couleur1 = "coul47_6h" Then couleur = 2
        ' Pieces 48 to 54 use colours 1, 3 and 4 and never produce 2: _2 is 1,3,4, _4 is 3,4,1 and
        ' _6 is 4,1,3.
        If couleur1 = "coul48_2g" Then couleur = 1
        ' The table of pieces 48 to 54 relabels piece 1's colours as 1 to 1, 2 to 3 and 3 to 4.
        ' Piece 1's _4 row 2,3,1 thus becomes 3,4,1, as listed for coul48_4g to coul48_4h.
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
        ' Worked trace: "coul49_6h" sets 3. Piece 1's 2 at _6h becomes 3 under this table.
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
        ' Piece 54 closes this run. The runs from 41 to 61 hold 21 pieces, the only ones whose
        ' codes can set 4.
        If couleur1 = "coul54_2g" Then couleur = 1
        If couleur1 = "coul54_2d" Then couleur = 3
        If couleur1 = "coul54_2h" Then couleur = 4
        If couleur1 = "coul54_4g" Then couleur = 3
        If couleur1 = "coul54_4d" Then couleur = 4
        If couleur1 = "coul54_4h" Then couleur = 1
        If couleur1 = "coul54_6g" Then couleur = 4
        If couleur1 = "coul54_6d" Then couleur = 1
        If couleur1 = "coul54_6h" Then couleur = 3
        ' Pieces 55 to 61 use colours 2, 3 and 4 and never produce 1: _2 is 2,3,4, _4 is 3,4,2 and
        ' _6 is 4,2,3. Piece 61 is the highest number listed in this section.
        If couleur1 = "coul55_2g" Then couleur = 2
        ' The table of pieces 55 to 61 raises each of piece 1's colours by one without wrapping: 1
        ' becomes 2, 2 becomes 3 and 3 becomes 4. Pieces 11 to 15 take the same step but wrap 3 to
        ' 1, which is why 4 appears here and not there.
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
        ' Worked trace: "coul56_4h" sets 2, piece 1's 1 at _4h raised by one.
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
        ' Piece 61 is the last block of this section, which holds 61 × 9 = 549 tests.
        If couleur1 = "coul61_2g" Then couleur = 2
        If couleur1 = "coul61_2d" Then couleur = 3
        If couleur1 = "coul61_2h" Then couleur = 4
        If couleur1 = "coul61_4g" Then couleur = 3
        If couleur1 = "coul61_4d" Then couleur = 4
        If couleur1 = "coul61_4h" Then couleur = 2
        If couleur1 = "coul61_6g" Then couleur = 4
        If couleur1 = "coul61_6d" Then couleur = 2
        If couleur1 = "coul61_6h" Then couleur = 3

        '//couleur 1 concat 1:4:7
        If couleur1 = "coul1_1g" Then couleur = 3
        ' This section covers codes ending in 1, 3 or 5, which use the letters g, d and b and
        ' never h. Write a piece's _2 values for g, d, h as x, y, z. Then _1 is z, y, x (the _2
        ' values reversed), _3 is x, z, y and _5 is y, x, z. For piece 1, where _2 = 1,2,3, this
        ' gives _1 = 3,2,1 (including coul1_1g = 3 just above), _3 = 1,3,2 and _5 = 2,1,3, as
        ' listed. Going from _1 to _3 to _5, the values again shift one place each time, but in
        ' the opposite direction to the 2, 4, 6 section: the new g takes the old b, the new d
        ' takes the old g and the new b takes the old d.
        If couleur1 = "coul1_1d" Then couleur = 2
        ' Compared with piece 1's even codes, _1d equals _2d (both 2), _1g equals _6g (both 3) and
        ' _1b equals _4h (both 1). These equalities follow from the reversal rule above, so they
        ' hold for every piece.
        If couleur1 = "coul1_1b" Then couleur = 1
        ' For _3 the same comparison gives _3g = _2g (1), _3d = _4d (3) and _3b = _6h (2).
        If couleur1 = "coul1_3g" Then couleur = 1
        If couleur1 = "coul1_3d" Then couleur = 3
        If couleur1 = "coul1_3b" Then couleur = 2
        ' For _5 it gives _5g = _4g (2), _5d = _6d (1) and _5b = _2h (3). Each odd code therefore
        ' copies one even code of the same piece. A changed even value keeps these links only if
        ' its matching odd value changes with it.
        If couleur1 = "coul1_5g" Then couleur = 2
        If couleur1 = "coul1_5d" Then couleur = 1
        If couleur1 = "coul1_5b" Then couleur = 3
        '//couleur 2 concat 1:4:7
        If couleur1 = "coul2_1g" Then couleur = 3
        If couleur1 = "coul2_1d" Then couleur = 2
        ' Worked trace: "coul2_1b" sets 1 here. By the links above it equals "coul2_4h", which is
        ' also 1.
        If couleur1 = "coul2_1b" Then couleur = 1
        If couleur1 = "coul2_3g" Then couleur = 1
        If couleur1 = "coul2_3d" Then couleur = 3
        If couleur1 = "coul2_3b" Then couleur = 2
        If couleur1 = "coul2_5g" Then couleur = 2
        If couleur1 = "coul2_5d" Then couleur = 1
        If couleur1 = "coul2_5b" Then couleur = 3

        '//couleur 3 concat 1:4:7
        If couleur1 = "coul3_1g" Then couleur = 3
        ' Piece 3's block is identical to pieces 1 and 2. The blank line before it has no effect
        ' on matching.
        If couleur1 = "coul3_1d" Then couleur = 2
        If couleur1 = "coul3_1b" Then couleur = 1
        If couleur1 = "coul3_3g" Then couleur = 1
        If couleur1 = "coul3_3d" Then couleur = 3
        If couleur1 = "coul3_3b" Then couleur = 2
        If couleur1 = "coul3_5g" Then couleur = 2
        If couleur1 = "coul3_5d" Then couleur = 1
        If couleur1 = "coul3_5b" Then couleur = 3
        '//couleur 4 concat 1:4:7
        If couleur1 = "coul4_1g" Then couleur = 3
        If couleur1 = "coul4_1d" Then couleur = 2
        If couleur1 = "coul4_1b" Then couleur = 1
        If couleur1 = "coul4_3g" Then couleur = 1
        If couleur1 = "coul4_3d" Then couleur = 3
        If couleur1 = "coul4_3b" Then couleur = 2
        If couleur1 = "coul4_5g" Then couleur = 2
        ' Worked trace: "coul4_5d" sets 1, equal to "coul4_6d" in the even section.
        If couleur1 = "coul4_5d" Then couleur = 1
        If couleur1 = "coul4_5b" Then couleur = 3

        '//couleur 5 concat 1:4:7
        If couleur1 = "coul5_1g" Then couleur = 2
        ' Pieces 5 to 10 have _2 = 1,3,2, so they get _1 = 2,3,1, _3 = 1,2,3 and _5 = 3,1,2.
        ' Pieces 16 to 32 repeat these values.
        If couleur1 = "coul5_1d" Then couleur = 3
        ' Worked trace for piece 5: its _2 row is 1,3,2, and _1b copies _2g, so "coul5_1b" sets 1
        ' here.
        If couleur1 = "coul5_1b" Then couleur = 1
        If couleur1 = "coul5_3g" Then couleur = 1
        ' Worked trace: "coul5_3d" sets 2 here, equal to "coul5_4d", which is also 2.
        If couleur1 = "coul5_3d" Then couleur = 2
        If couleur1 = "coul5_3b" Then couleur = 3
        If couleur1 = "coul5_5g" Then couleur = 3
        If couleur1 = "coul5_5d" Then couleur = 1
        If couleur1 = "coul5_5b" Then couleur = 2
        '//couleur 6 concat 1:4:7
        If couleur1 = "coul6_1g" Then couleur = 2
        If couleur1 = "coul6_1d" Then couleur = 3
        If couleur1 = "coul6_1b" Then couleur = 1
        If couleur1 = "coul6_3g" Then couleur = 1
        If couleur1 = "coul6_3d" Then couleur = 2
        If couleur1 = "coul6_3b" Then couleur = 3
        If couleur1 = "coul6_5g" Then couleur = 3
        If couleur1 = "coul6_5d" Then couleur = 1
        If couleur1 = "coul6_5b" Then couleur = 2
        '//couleur 7 concat 1:4:7
        If couleur1 = "coul7_1g" Then couleur = 2
        If couleur1 = "coul7_1d" Then couleur = 3
        If couleur1 = "coul7_1b" Then couleur = 1
        If couleur1 = "coul7_3g" Then couleur = 1
        If couleur1 = "coul7_3d" Then couleur = 2
        If couleur1 = "coul7_3b" Then couleur = 3
        If couleur1 = "coul7_5g" Then couleur = 3
        If couleur1 = "coul7_5d" Then couleur = 1
        If couleur1 = "coul7_5b" Then couleur = 2
        '//couleur 8 concat 1:4:7
        If couleur1 = "coul8_1g" Then couleur = 2
        ' Worked trace: "coul8_1d" sets 3, copying "coul8_2d".
        If couleur1 = "coul8_1d" Then couleur = 3
        If couleur1 = "coul8_1b" Then couleur = 1
        If couleur1 = "coul8_3g" Then couleur = 1
        If couleur1 = "coul8_3d" Then couleur = 2
        If couleur1 = "coul8_3b" Then couleur = 3
        If couleur1 = "coul8_5g" Then couleur = 3
        If couleur1 = "coul8_5d" Then couleur = 1
        If couleur1 = "coul8_5b" Then couleur = 2

        '//couleur 9 concat 1:4:7

        If couleur1 = "coul9_1g" Then couleur = 2
        If couleur1 = "coul9_1d" Then couleur = 3
        If couleur1 = "coul9_1b" Then couleur = 1
        If couleur1 = "coul9_3g" Then couleur = 1
        If couleur1 = "coul9_3d" Then couleur = 2
        If couleur1 = "coul9_3b" Then couleur = 3
        If couleur1 = "coul9_5g" Then couleur = 3
        If couleur1 = "coul9_5d" Then couleur = 1
        ' Worked trace: "coul9_5b" sets 2, equal to "coul9_2h".
        If couleur1 = "coul9_5b" Then couleur = 2
        '//couleur 10 concat 1:4:7
        If couleur1 = "coul10_1g" Then couleur = 2
        If couleur1 = "coul10_1d" Then couleur = 3
        If couleur1 = "coul10_1b" Then couleur = 1
        If couleur1 = "coul10_3g" Then couleur = 1
        If couleur1 = "coul10_3d" Then couleur = 2
        If couleur1 = "coul10_3b" Then couleur = 3
        If couleur1 = "coul10_5g" Then couleur = 3
        If couleur1 = "coul10_5d" Then couleur = 1
        If couleur1 = "coul10_5b" Then couleur = 2
        '//couleur 11 concat 1:4:7

        If couleur1 = "coul11_1g" Then couleur = 1
        ' Pieces 11 to 15 have _2 = 2,3,1, so they get _1 = 1,3,2, _3 = 2,1,3 and _5 = 3,2,1.
        ' Pieces 33 to 40 repeat these values.
        If couleur1 = "coul11_1d" Then couleur = 3
        ' Worked trace: piece 11's _2 row is 2,3,1, so "coul11_1b", which copies _2g, sets 2 here.
        If couleur1 = "coul11_1b" Then couleur = 2
        If couleur1 = "coul11_3g" Then couleur = 2
        ' Worked trace: "coul11_3d" sets 1, the same as "coul11_4d".
        If couleur1 = "coul11_3d" Then couleur = 1
        If couleur1 = "coul11_3b" Then couleur = 3
        If couleur1 = "coul11_5g" Then couleur = 3
        If couleur1 = "coul11_5d" Then couleur = 2
        If couleur1 = "coul11_5b" Then couleur = 1
        '//couleur 12 concat 1:4:7
        If couleur1 = "coul12_1g" Then couleur = 1
        If couleur1 = "coul12_1d" Then couleur = 3
        If couleur1 = "coul12_1b" Then couleur = 2
        If couleur1 = "coul12_3g" Then couleur = 2
        If couleur1 = "coul12_3d" Then couleur = 1
        If couleur1 = "coul12_3b" Then couleur = 3
        If couleur1 = "coul12_5g" Then couleur = 3
        If couleur1 = "coul12_5d" Then couleur = 2
        If couleur1 = "coul12_5b" Then couleur = 1

        '//couleur 13 concat 1:4:7
        If couleur1 = "coul13_1g" Then couleur = 1
        If couleur1 = "coul13_1d" Then couleur = 3
        If couleur1 = "coul13_1b" Then couleur = 2
        If couleur1 = "coul13_3g" Then couleur = 2
        If couleur1 = "coul13_3d" Then couleur = 1
        If couleur1 = "coul13_3b" Then couleur = 3
        If couleur1 = "coul13_5g" Then couleur = 3
        If couleur1 = "coul13_5d" Then couleur = 2
        If couleur1 = "coul13_5b" Then couleur = 1
        '//couleur 14 concat 1:4:7

        If couleur1 = "coul14_1g" Then couleur = 1
        If couleur1 = "coul14_1d" Then couleur = 3
        If couleur1 = "coul14_1b" Then couleur = 2
        If couleur1 = "coul14_3g" Then couleur = 2
        If couleur1 = "coul14_3d" Then couleur = 1
        If couleur1 = "coul14_3b" Then couleur = 3
        ' Worked trace: "coul14_5g" sets 3, equal to "coul14_4g".
        If couleur1 = "coul14_5g" Then couleur = 3
        If couleur1 = "coul14_5d" Then couleur = 2
        If couleur1 = "coul14_5b" Then couleur = 1
        '//couleur 15 concat 1:4:7
        If couleur1 = "coul15_1g" Then couleur = 1
        If couleur1 = "coul15_1d" Then couleur = 3
        If couleur1 = "coul15_1b" Then couleur = 2
        If couleur1 = "coul15_3g" Then couleur = 2
        If couleur1 = "coul15_3d" Then couleur = 1
        If couleur1 = "coul15_3b" Then couleur = 3
        If couleur1 = "coul15_5g" Then couleur = 3
        If couleur1 = "coul15_5d" Then couleur = 2
        If couleur1 = "coul15_5b" Then couleur = 1
        '//couleur 16 concat 1:4:7
        If couleur1 = "coul16_1g" Then couleur = 2
        ' In this section, pieces 16 to 32 return to the values of pieces 5 to 10, matching the
        ' table they share in the 2, 4, 6 section.
        If couleur1 = "coul16_1d" Then couleur = 3
        ' Worked trace: "coul16_1b" sets 1, the same as "coul5_1b". Pieces 16 to 32 give 17 × 9 =
        ' 153 lines here. With pieces 5 to 10 the table fills 207 lines of this section, matching
        ' the even section.
        If couleur1 = "coul16_1b" Then couleur = 1
        If couleur1 = "coul16_3g" Then couleur = 1
        If couleur1 = "coul16_3d" Then couleur = 2
        If couleur1 = "coul16_3b" Then couleur = 3
        If couleur1 = "coul16_5g" Then couleur = 3
        If couleur1 = "coul16_5d" Then couleur = 1
        If couleur1 = "coul16_5b" Then couleur = 2
        '//couleur 17 concat 1:4:7
        If couleur1 = "coul17_1g" Then couleur = 2
        If couleur1 = "coul17_1d" Then couleur = 3
        If couleur1 = "coul17_1b" Then couleur = 1
        If couleur1 = "coul17_3g" Then couleur = 1
        If couleur1 = "coul17_3d" Then couleur = 2
        If couleur1 = "coul17_3b" Then couleur = 3
        If couleur1 = "coul17_5g" Then couleur = 3
        If couleur1 = "coul17_5d" Then couleur = 1
        If couleur1 = "coul17_5b" Then couleur = 2
        '//couleur 18 concat 1:4:7
        If couleur1 = "coul18_1g" Then couleur = 2
        If couleur1 = "coul18_1d" Then couleur = 3
        If couleur1 = "coul18_1b" Then couleur = 1
        If couleur1 = "coul18_3g" Then couleur = 1
        If couleur1 = "coul18_3d" Then couleur = 2
        If couleur1 = "coul18_3b" Then couleur = 3
        If couleur1 = "coul18_5g" Then couleur = 3
        If couleur1 = "coul18_5d" Then couleur = 1
        If couleur1 = "coul18_5b" Then couleur = 2
        '//couleur 19 concat 1:4:7
        If couleur1 = "coul19_1g" Then couleur = 2
        If couleur1 = "coul19_1d" Then couleur = 3
        If couleur1 = "coul19_1b" Then couleur = 1
        If couleur1 = "coul19_3g" Then couleur = 1
        If couleur1 = "coul19_3d" Then couleur = 2
        If couleur1 = "coul19_3b" Then couleur = 3
        If couleur1 = "coul19_5g" Then couleur = 3
        If couleur1 = "coul19_5d" Then couleur = 1
        If couleur1 = "coul19_5b" Then couleur = 2
        '//couleur 20 concat 1:4:7
        If couleur1 = "coul20_1g" Then couleur = 2
        If couleur1 = "coul20_1d" Then couleur = 3
        If couleur1 = "coul20_1b" Then couleur = 1
        If couleur1 = "coul20_3g" Then couleur = 1
        If couleur1 = "coul20_3d" Then couleur = 2
        If couleur1 = "coul20_3b" Then couleur = 3
        If couleur1 = "coul20_5g" Then couleur = 3
        If couleur1 = "coul20_5d" Then couleur = 1
        If couleur1 = "coul20_5b" Then couleur = 2
        '//couleur 21 concat 1:4:7
        If couleur1 = "coul21_1g" Then couleur = 2
        ' Worked trace: "coul21_1d" sets 3, copying "coul21_2d".
        If couleur1 = "coul21_1d" Then couleur = 3
        If couleur1 = "coul21_1b" Then couleur = 1
        If couleur1 = "coul21_3g" Then couleur = 1
        If couleur1 = "coul21_3d" Then couleur = 2
        If couleur1 = "coul21_3b" Then couleur = 3
        If couleur1 = "coul21_5g" Then couleur = 3
        If couleur1 = "coul21_5d" Then couleur = 1
        If couleur1 = "coul21_5b" Then couleur = 2
        '//couleur 22 concat 1:4:7
        If couleur1 = "coul22_1g" Then couleur = 2
        If couleur1 = "coul22_1d" Then couleur = 3
        If couleur1 = "coul22_1b" Then couleur = 1
        If couleur1 = "coul22_3g" Then couleur = 1
        If couleur1 = "coul22_3d" Then couleur = 2
        If couleur1 = "coul22_3b" Then couleur = 3
        If couleur1 = "coul22_5g" Then couleur = 3
        If couleur1 = "coul22_5d" Then couleur = 1
        If couleur1 = "coul22_5b" Then couleur = 2
        '//couleur 23 concat 1:4:7
        If couleur1 = "coul23_1g" Then couleur = 2
        If couleur1 = "coul23_1d" Then couleur = 3
        If couleur1 = "coul23_1b" Then couleur = 1
        If couleur1 = "coul23_3g" Then couleur = 1
        If couleur1 = "coul23_3d" Then couleur = 2
        If couleur1 = "coul23_3b" Then couleur = 3
        If couleur1 = "coul23_5g" Then couleur = 3
        If couleur1 = "coul23_5d" Then couleur = 1
        If couleur1 = "coul23_5b" Then couleur = 2
        '//couleur 24 concat 1:4:7

        If couleur1 = "coul24_1g" Then couleur = 2
        If couleur1 = "coul24_1d" Then couleur = 3
        If couleur1 = "coul24_1b" Then couleur = 1
        If couleur1 = "coul24_3g" Then couleur = 1
        If couleur1 = "coul24_3d" Then couleur = 2
        If couleur1 = "coul24_3b" Then couleur = 3
        If couleur1 = "coul24_5g" Then couleur = 3
        If couleur1 = "coul24_5d" Then couleur = 1
        If couleur1 = "coul24_5b" Then couleur = 2
        '//couleur 25 concat 1:4:7
        If couleur1 = "coul25_1g" Then couleur = 2
        If couleur1 = "coul25_1d" Then couleur = 3
        If couleur1 = "coul25_1b" Then couleur = 1
        If couleur1 = "coul25_3g" Then couleur = 1
        If couleur1 = "coul25_3d" Then couleur = 2
        ' Worked trace: "coul25_3b" sets 3, equal to "coul25_6h".
        If couleur1 = "coul25_3b" Then couleur = 3
        If couleur1 = "coul25_5g" Then couleur = 3
        If couleur1 = "coul25_5d" Then couleur = 1
        If couleur1 = "coul25_5b" Then couleur = 2
        '//couleur 26 concat 1:4:7
        If couleur1 = "coul26_1g" Then couleur = 2
        If couleur1 = "coul26_1d" Then couleur = 3
        If couleur1 = "coul26_1b" Then couleur = 1
        If couleur1 = "coul26_3g" Then couleur = 1
        If couleur1 = "coul26_3d" Then couleur = 2
        If couleur1 = "coul26_3b" Then couleur = 3
        If couleur1 = "coul26_5g" Then couleur = 3
        If couleur1 = "coul26_5d" Then couleur = 1
        If couleur1 = "coul26_5b" Then couleur = 2
        '//couleur 27 concat 1:4:7
        If couleur1 = "coul27_1g" Then couleur = 2
        If couleur1 = "coul27_1d" Then couleur = 3
        If couleur1 = "coul27_1b" Then couleur = 1
        If couleur1 = "coul27_3g" Then couleur = 1
        If couleur1 = "coul27_3d" Then couleur = 2
        If couleur1 = "coul27_3b" Then couleur = 3
        If couleur1 = "coul27_5g" Then couleur = 3
        If couleur1 = "coul27_5d" Then couleur = 1
        If couleur1 = "coul27_5b" Then couleur = 2
        '//couleur 28 concat 1:4:7
        If couleur1 = "coul28_1g" Then couleur = 2
        If couleur1 = "coul28_1d" Then couleur = 3
        If couleur1 = "coul28_1b" Then couleur = 1
        If couleur1 = "coul28_3g" Then couleur = 1
        If couleur1 = "coul28_3d" Then couleur = 2
        If couleur1 = "coul28_3b" Then couleur = 3
        If couleur1 = "coul28_5g" Then couleur = 3
        If couleur1 = "coul28_5d" Then couleur = 1
        If couleur1 = "coul28_5b" Then couleur = 2
        '//couleur 29 concat 1:4:7
        If couleur1 = "coul29_1g" Then couleur = 2
        If couleur1 = "coul29_1d" Then couleur = 3
        If couleur1 = "coul29_1b" Then couleur = 1
        If couleur1 = "coul29_3g" Then couleur = 1
        If couleur1 = "coul29_3d" Then couleur = 2
        If couleur1 = "coul29_3b" Then couleur = 3
        ' Worked trace: "coul29_5g" sets 3, equal to "coul29_4g".
        If couleur1 = "coul29_5g" Then couleur = 3
        If couleur1 = "coul29_5d" Then couleur = 1
        If couleur1 = "coul29_5b" Then couleur = 2
        '//couleur 30 concat 1:4:7
        If couleur1 = "coul30_1g" Then couleur = 2
        If couleur1 = "coul30_1d" Then couleur = 3
        If couleur1 = "coul30_1b" Then couleur = 1
        If couleur1 = "coul30_3g" Then couleur = 1
        If couleur1 = "coul30_3d" Then couleur = 2
        If couleur1 = "coul30_3b" Then couleur = 3
        If couleur1 = "coul30_5g" Then couleur = 3
        If couleur1 = "coul30_5d" Then couleur = 1
        If couleur1 = "coul30_5b" Then couleur = 2
        '//couleur 31 concat 1:4:7
        If couleur1 = "coul31_1g" Then couleur = 2
        If couleur1 = "coul31_1d" Then couleur = 3
        If couleur1 = "coul31_1b" Then couleur = 1
        If couleur1 = "coul31_3g" Then couleur = 1
        If couleur1 = "coul31_3d" Then couleur = 2
        If couleur1 = "coul31_3b" Then couleur = 3
        If couleur1 = "coul31_5g" Then couleur = 3
        If couleur1 = "coul31_5d" Then couleur = 1
        If couleur1 = "coul31_5b" Then couleur = 2
        '//couleur 32 concat 1:4:7
        If couleur1 = "coul32_1g" Then couleur = 2
        If couleur1 = "coul32_1d" Then couleur = 3
        If couleur1 = "coul32_1b" Then couleur = 1
        If couleur1 = "coul32_3g" Then couleur = 1
        If couleur1 = "coul32_3d" Then couleur = 2
        If couleur1 = "coul32_3b" Then couleur = 3
        If couleur1 = "coul32_5g" Then couleur = 3
        If couleur1 = "coul32_5d" Then couleur = 1
        If couleur1 = "coul32_5b" Then couleur = 2
        '//couleur 33 concat 1:4:7
        If couleur1 = "coul33_1g" Then couleur = 1
        ' Here, pieces 33 to 40 match pieces 11 to 15, as they do in the 2, 4, 6 section.
        If couleur1 = "coul33_1d" Then couleur = 3
        ' Worked trace: "coul33_1b" sets 2, which matches "coul33_2g" and the value "coul11_1b"
        ' gets.
        If couleur1 = "coul33_1b" Then couleur = 2
        If couleur1 = "coul33_3g" Then couleur = 2
        If couleur1 = "coul33_3d" Then couleur = 1
        If couleur1 = "coul33_3b" Then couleur = 3
        If couleur1 = "coul33_5g" Then couleur = 3
        If couleur1 = "coul33_5d" Then couleur = 2
        If couleur1 = "coul33_5b" Then couleur = 1
        '//couleur 34 concat 1:4:7
        If couleur1 = "coul34_1g" Then couleur = 1
        If couleur1 = "coul34_1d" Then couleur = 3
        If couleur1 = "coul34_1b" Then couleur = 2
        If couleur1 = "coul34_3g" Then couleur = 2
        If couleur1 = "coul34_3d" Then couleur = 1
        If couleur1 = "coul34_3b" Then couleur = 3
        If couleur1 = "coul34_5g" Then couleur = 3
        If couleur1 = "coul34_5d" Then couleur = 2
        If couleur1 = "coul34_5b" Then couleur = 1
        '//couleur 35 concat 1:4:7
        If couleur1 = "coul35_1g" Then couleur = 1
        If couleur1 = "coul35_1d" Then couleur = 3
        If couleur1 = "coul35_1b" Then couleur = 2
        If couleur1 = "coul35_3g" Then couleur = 2
        If couleur1 = "coul35_3d" Then couleur = 1
        If couleur1 = "coul35_3b" Then couleur = 3
        If couleur1 = "coul35_5g" Then couleur = 3
        If couleur1 = "coul35_5d" Then couleur = 2
        If couleur1 = "coul35_5b" Then couleur = 1
        '//couleur 36 concat 1:4:7
        If couleur1 = "coul36_1g" Then couleur = 1
        If couleur1 = "coul36_1d" Then couleur = 3
        If couleur1 = "coul36_1b" Then couleur = 2
        If couleur1 = "coul36_3g" Then couleur = 2
        If couleur1 = "coul36_3d" Then couleur = 1
        If couleur1 = "coul36_3b" Then couleur = 3
        If couleur1 = "coul36_5g" Then couleur = 3
        If couleur1 = "coul36_5d" Then couleur = 2
        If couleur1 = "coul36_5b" Then couleur = 1
        '//couleur 37 concat 1:4:7
        If couleur1 = "coul37_1g" Then couleur = 1
        If couleur1 = "coul37_1d" Then couleur = 3
        If couleur1 = "coul37_1b" Then couleur = 2
        If couleur1 = "coul37_3g" Then couleur = 2
        If couleur1 = "coul37_3d" Then couleur = 1
        If couleur1 = "coul37_3b" Then couleur = 3
        If couleur1 = "coul37_5g" Then couleur = 3
        If couleur1 = "coul37_5d" Then couleur = 2
        If couleur1 = "coul37_5b" Then couleur = 1
        '//couleur 38 concat 1:4:7
        If couleur1 = "coul38_1g" Then couleur = 1
        If couleur1 = "coul38_1d" Then couleur = 3
        If couleur1 = "coul38_1b" Then couleur = 2
        If couleur1 = "coul38_3g" Then couleur = 2
        If couleur1 = "coul38_3d" Then couleur = 1
        If couleur1 = "coul38_3b" Then couleur = 3
        If couleur1 = "coul38_5g" Then couleur = 3
        If couleur1 = "coul38_5d" Then couleur = 2
        If couleur1 = "coul38_5b" Then couleur = 1
        '//couleur 39 concat 1:4:7
        If couleur1 = "coul39_1g" Then couleur = 1
        If couleur1 = "coul39_1d" Then couleur = 3
        If couleur1 = "coul39_1b" Then couleur = 2
        If couleur1 = "coul39_3g" Then couleur = 2
        If couleur1 = "coul39_3d" Then couleur = 1
        If couleur1 = "coul39_3b" Then couleur = 3
        If couleur1 = "coul39_5g" Then couleur = 3
        If couleur1 = "coul39_5d" Then couleur = 2
        If couleur1 = "coul39_5b" Then couleur = 1
        '//couleur 40 concat 1:4:7
        If couleur1 = "coul40_1g" Then couleur = 1
        If couleur1 = "coul40_1d" Then couleur = 3
        If couleur1 = "coul40_1b" Then couleur = 2
        If couleur1 = "coul40_3g" Then couleur = 2
        If couleur1 = "coul40_3d" Then couleur = 1
        If couleur1 = "coul40_3b" Then couleur = 3
        If couleur1 = "coul40_5g" Then couleur = 3
        If couleur1 = "coul40_5d" Then couleur = 2
        If couleur1 = "coul40_5b" Then couleur = 1
        '//couleur 41 concat 1:4:7
        If couleur1 = "coul41_1g" Then couleur = 4
        ' Pieces 41 to 47 have _2 = 1,2,4, so they get _1 = 4,2,1, _3 = 1,4,2 and _5 = 2,1,4.
        If couleur1 = "coul41_1d" Then couleur = 2
        ' Worked trace: "coul41_1b" sets 1, copying _2g. "coul41_1g" just above copies _6g and so
        ' gives 4.
        If couleur1 = "coul41_1b" Then couleur = 1
        If couleur1 = "coul41_3g" Then couleur = 1
        ' Worked trace: "coul41_3d" sets 4, the same as "coul41_4d".
        If couleur1 = "coul41_3d" Then couleur = 4
        If couleur1 = "coul41_3b" Then couleur = 2
        If couleur1 = "coul41_5g" Then couleur = 2
        If couleur1 = "coul41_5d" Then couleur = 1
        If couleur1 = "coul41_5b" Then couleur = 4
        '//couleur 42 concat 1:4:7
        If couleur1 = "coul42_1g" Then couleur = 4
        ' Colour counts across the whole routine: pieces 41 to 61 are 21 pieces, each producing 4
        ' from 6 of its 18 codes, so 126 of the 1098 codes give 4. Colours 1, 2 and 3 are each
        ' used by 54 pieces, so each is produced by 324 codes.
        If couleur1 = "coul42_1d" Then couleur = 2
        If couleur1 = "coul42_1b" Then couleur = 1
        If couleur1 = "coul42_3g" Then couleur = 1
        If couleur1 = "coul42_3d" Then couleur = 4
        If couleur1 = "coul42_3b" Then couleur = 2
        If couleur1 = "coul42_5g" Then couleur = 2
        If couleur1 = "coul42_5d" Then couleur = 1
        If couleur1 = "coul42_5b" Then couleur = 4
        '//couleur 43 concat 1:4:7
        If couleur1 = "coul43_1g" Then couleur = 4
        If couleur1 = "coul43_1d" Then couleur = 2
        If couleur1 = "coul43_1b" Then couleur = 1
        If couleur1 = "coul43_3g" Then couleur = 1
        If couleur1 = "coul43_3d" Then couleur = 4
        If couleur1 = "coul43_3b" Then couleur = 2
        If couleur1 = "coul43_5g" Then couleur = 2
        If couleur1 = "coul43_5d" Then couleur = 1
        If couleur1 = "coul43_5b" Then couleur = 4
        '//couleur 44 concat 1:4:7
        If couleur1 = "coul44_1g" Then couleur = 4
        If couleur1 = "coul44_1d" Then couleur = 2
        If couleur1 = "coul44_1b" Then couleur = 1
        If couleur1 = "coul44_3g" Then couleur = 1
        If couleur1 = "coul44_3d" Then couleur = 4
        If couleur1 = "coul44_3b" Then couleur = 2
        If couleur1 = "coul44_5g" Then couleur = 2
        If couleur1 = "coul44_5d" Then couleur = 1
        If couleur1 = "coul44_5b" Then couleur = 4
        '//couleur 45 concat 1:4:7
        If couleur1 = "coul45_1g" Then couleur = 4
        If couleur1 = "coul45_1d" Then couleur = 2
        If couleur1 = "coul45_1b" Then couleur = 1
        If couleur1 = "coul45_3g" Then couleur = 1
        If couleur1 = "coul45_3d" Then couleur = 4
        If couleur1 = "coul45_3b" Then couleur = 2
        If couleur1 = "coul45_5g" Then couleur = 2
        If couleur1 = "coul45_5d" Then couleur = 1
        If couleur1 = "coul45_5b" Then couleur = 4
        '//couleur 46 concat 1:4:7
        If couleur1 = "coul46_1g" Then couleur = 4
        ' Piece 46 copies piece 41 line for line, as do the other pieces up to 47.
        If couleur1 = "coul46_1d" Then couleur = 2
        If couleur1 = "coul46_1b" Then couleur = 1
        If couleur1 = "coul46_3g" Then couleur = 1
        If couleur1 = "coul46_3d" Then couleur = 4
        If couleur1 = "coul46_3b" Then couleur = 2
        If couleur1 = "coul46_5g" Then couleur = 2
        If couleur1 = "coul46_5d" Then couleur = 1
        If couleur1 = "coul46_5b" Then couleur = 4
        '//couleur 47 concat 1:4:7
        If couleur1 = "coul47_1g" Then couleur = 4
        If couleur1 = "coul47_1d" Then couleur = 2
        If couleur1 = "coul47_1b" Then couleur = 1
        If couleur1 = "coul47_3g" Then couleur = 1
        If couleur1 = "coul47_3d" Then couleur = 4
        If couleur1 = "coul47_3b" Then couleur = 2
        If couleur1 = "coul47_5g" Then couleur = 2
        If couleur1 = "coul47_5d" Then couleur = 1
        If couleur1 = "coul47_5b" Then couleur = 4
        '//couleur 48 concat 1:4:7
        If couleur1 = "coul48_1g" Then couleur = 4
        ' Pieces 48 to 54 have _2 = 1,3,4, so they get _1 = 4,3,1, _3 = 1,4,3 and _5 = 3,1,4.
        If couleur1 = "coul48_1d" Then couleur = 3
        ' Worked trace: "coul48_1b" sets 1, copying "coul48_2g". "coul48_1d" just above sets 3,
        ' copying "coul48_2d".
        If couleur1 = "coul48_1b" Then couleur = 1
        If couleur1 = "coul48_3g" Then couleur = 1
        If couleur1 = "coul48_3d" Then couleur = 4
        If couleur1 = "coul48_3b" Then couleur = 3
        ' Worked trace: "coul48_5g" sets 3, equal to "coul48_4g".
        If couleur1 = "coul48_5g" Then couleur = 3
        If couleur1 = "coul48_5d" Then couleur = 1
        If couleur1 = "coul48_5b" Then couleur = 4
        '//couleur 49 concat 1:4:7
        If couleur1 = "coul49_1g" Then couleur = 4
        If couleur1 = "coul49_1d" Then couleur = 3
        If couleur1 = "coul49_1b" Then couleur = 1
        If couleur1 = "coul49_3g" Then couleur = 1
        If couleur1 = "coul49_3d" Then couleur = 4
        If couleur1 = "coul49_3b" Then couleur = 3
        If couleur1 = "coul49_5g" Then couleur = 3
        If couleur1 = "coul49_5d" Then couleur = 1
        If couleur1 = "coul49_5b" Then couleur = 4
        '//couleur 50 concat 1:4:7
        If couleur1 = "coul50_1g" Then couleur = 4
        If couleur1 = "coul50_1d" Then couleur = 3
        If couleur1 = "coul50_1b" Then couleur = 1
        If couleur1 = "coul50_3g" Then couleur = 1
        If couleur1 = "coul50_3d" Then couleur = 4
        If couleur1 = "coul50_3b" Then couleur = 3
        If couleur1 = "coul50_5g" Then couleur = 3
        If couleur1 = "coul50_5d" Then couleur = 1
        If couleur1 = "coul50_5b" Then couleur = 4
        '//couleur 51 concat 1:4:7
        If couleur1 = "coul51_1g" Then couleur = 4
        If couleur1 = "coul51_1d" Then couleur = 3
        If couleur1 = "coul51_1b" Then couleur = 1
        If couleur1 = "coul51_3g" Then couleur = 1
        If couleur1 = "coul51_3d" Then couleur = 4
        If couleur1 = "coul51_3b" Then couleur = 3
        If couleur1 = "coul51_5g" Then couleur = 3
        If couleur1 = "coul51_5d" Then couleur = 1
        If couleur1 = "coul51_5b" Then couleur = 4
        '//couleur 52 concat 1:4:7
        If couleur1 = "coul52_1g" Then couleur = 4
        ' Piece 52 copies piece 48. Like their even codes, the odd codes of pieces 48 to 54 never
        ' set 2.
        If couleur1 = "coul52_1d" Then couleur = 3
        If couleur1 = "coul52_1b" Then couleur = 1
        If couleur1 = "coul52_3g" Then couleur = 1
        If couleur1 = "coul52_3d" Then couleur = 4
        If couleur1 = "coul52_3b" Then couleur = 3
        If couleur1 = "coul52_5g" Then couleur = 3
        If couleur1 = "coul52_5d" Then couleur = 1
        If couleur1 = "coul52_5b" Then couleur = 4
        '//couleur 53 concat 1:4:7
        If couleur1 = "coul53_1g" Then couleur = 4
        If couleur1 = "coul53_1d" Then couleur = 3
        If couleur1 = "coul53_1b" Then couleur = 1
        If couleur1 = "coul53_3g" Then couleur = 1
        If couleur1 = "coul53_3d" Then couleur = 4
        If couleur1 = "coul53_3b" Then couleur = 3
        If couleur1 = "coul53_5g" Then couleur = 3
        If couleur1 = "coul53_5d" Then couleur = 1
        If couleur1 = "coul53_5b" Then couleur = 4
        '//couleur 54 concat 1:4:7
        If couleur1 = "coul54_1g" Then couleur = 4
        If couleur1 = "coul54_1d" Then couleur = 3
        If couleur1 = "coul54_1b" Then couleur = 1
        If couleur1 = "coul54_3g" Then couleur = 1
        If couleur1 = "coul54_3d" Then couleur = 4
        If couleur1 = "coul54_3b" Then couleur = 3
        If couleur1 = "coul54_5g" Then couleur = 3
        If couleur1 = "coul54_5d" Then couleur = 1
        If couleur1 = "coul54_5b" Then couleur = 4
        '//couleur 55 concat 1:4:7
        If couleur1 = "coul55_1g" Then couleur = 4
        ' Pieces 55 to 61 have _2 = 2,3,4, so they get _1 = 4,3,2, _3 = 2,4,3 and _5 = 3,2,4. This
        ' is the last block, so any code numbered above 61 matches nothing and leaves couleur
        ' unchanged.
        If couleur1 = "coul55_1d" Then couleur = 3
        ' Worked trace: "coul55_1b" sets 2, copying "coul55_2g". "coul55_1g" just above copies
        ' "coul55_6g" and gives 4.
        If couleur1 = "coul55_1b" Then couleur = 2
        If couleur1 = "coul55_3g" Then couleur = 2
        ' Worked trace: "coul55_3d" sets 4, the same as "coul55_4d".
        If couleur1 = "coul55_3d" Then couleur = 4
        If couleur1 = "coul55_3b" Then couleur = 3
        If couleur1 = "coul55_5g" Then couleur = 3
        If couleur1 = "coul55_5d" Then couleur = 2
        If couleur1 = "coul55_5b" Then couleur = 4
        '//couleur 56 concat 1:4:7
        If couleur1 = "coul56_1g" Then couleur = 4
        If couleur1 = "coul56_1d" Then couleur = 3
        If couleur1 = "coul56_1b" Then couleur = 2
        If couleur1 = "coul56_3g" Then couleur = 2
        If couleur1 = "coul56_3d" Then couleur = 4
        If couleur1 = "coul56_3b" Then couleur = 3
        If couleur1 = "coul56_5g" Then couleur = 3
        If couleur1 = "coul56_5d" Then couleur = 2
        If couleur1 = "coul56_5b" Then couleur = 4
        '//couleur 57 concat 1:4:7
        If couleur1 = "coul57_1g" Then couleur = 4
        If couleur1 = "coul57_1d" Then couleur = 3
        If couleur1 = "coul57_1b" Then couleur = 2
        If couleur1 = "coul57_3g" Then couleur = 2
        If couleur1 = "coul57_3d" Then couleur = 4
        If couleur1 = "coul57_3b" Then couleur = 3
        If couleur1 = "coul57_5g" Then couleur = 3
        If couleur1 = "coul57_5d" Then couleur = 2
        If couleur1 = "coul57_5b" Then couleur = 4
        '//couleur 58 concat 1:4:7
        If couleur1 = "coul58_1g" Then couleur = 4
        If couleur1 = "coul58_1d" Then couleur = 3
        If couleur1 = "coul58_1b" Then couleur = 2
        If couleur1 = "coul58_3g" Then couleur = 2
        If couleur1 = "coul58_3d" Then couleur = 4
        If couleur1 = "coul58_3b" Then couleur = 3
        If couleur1 = "coul58_5g" Then couleur = 3
        If couleur1 = "coul58_5d" Then couleur = 2
        If couleur1 = "coul58_5b" Then couleur = 4
        '//couleur 59 concat 1:4:7
        If couleur1 = "coul59_1g" Then couleur = 4
        If couleur1 = "coul59_1d" Then couleur = 3
        If couleur1 = "coul59_1b" Then couleur = 2
        If couleur1 = "coul59_3g" Then couleur = 2
        If couleur1 = "coul59_3d" Then couleur = 4
        If couleur1 = "coul59_3b" Then couleur = 3
        If couleur1 = "coul59_5g" Then couleur = 3
        ' Worked trace: "coul59_5d" sets 2, equal to "coul59_6d".
        If couleur1 = "coul59_5d" Then couleur = 2
        If couleur1 = "coul59_5b" Then couleur = 4
        '//couleur 60 concat 1:4:7
        If couleur1 = "coul60_1g" Then couleur = 4
        If couleur1 = "coul60_1d" Then couleur = 3
        If couleur1 = "coul60_1b" Then couleur = 2
        If couleur1 = "coul60_3g" Then couleur = 2
        If couleur1 = "coul60_3d" Then couleur = 4
        If couleur1 = "coul60_3b" Then couleur = 3
        If couleur1 = "coul60_5g" Then couleur = 3
        If couleur1 = "coul60_5d" Then couleur = 2
        If couleur1 = "coul60_5b" Then couleur = 4
        '//couleur 61 concat 1:4:7
        If couleur1 = "coul61_1g" Then couleur = 4
        If couleur1 = "coul61_1d" Then couleur = 3
        If couleur1 = "coul61_1b" Then couleur = 2
        If couleur1 = "coul61_3g" Then couleur = 2
        If couleur1 = "coul61_3d" Then couleur = 4
        If couleur1 = "coul61_3b" Then couleur = 3
        If couleur1 = "coul61_5g" Then couleur = 3
        If couleur1 = "coul61_5d" Then couleur = 2
        ' Worked trace: "coul61_5b" sets 4, equal to "coul61_2h", and this is the last of the 1098
        ' tests.
        If couleur1 = "coul61_5b" Then couleur = 4


    End Sub
End Class
