Imports System.IO.Directory
Imports System.Media
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle18_3_MouseUpEvent(sender As object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_3.MouseUpEvent

        ' A right click replaces this triangle with triangle18_4, which is shown and brought to
        ' the front.
        If e.button = 2 Then
            triangle18_3.Visible = False
            triangle18_4.Visible = True : triangle18_4.BringToFront()
            EXIT SUB
        End If

REM Maintien d'un triangle par clique gauche avec la souris pour le manipuler
If e.button = 1 Then

_mouseDown =  False

End if

REM On donne toutes les valeurs potentielles du triangle 3 par rapport 煎 ces 3 points de rencontre
    trg1 = 0 : trd1 = 0 : trh1 = 0
    ' These flags carry the previous drop's results, so they are cleared first. Otherwise an old
    ' match could open exercises or raise the counter.
    trg2 = 0 : trd2 = 0 : trh2 = 0
    trg3 = 0 : trd3 = 0 : trh3 = 0

REM On d閠ermine que chaque triangle est neutre et que ses trois cot駸 sont gris
    chiffre1g = 9
    chiffre1d = 3
    chiffre1b = 9

REM _____________________________________________________________________________       
REM Si le triangle3 rencontre un cot de couleur rose ( le 1 du triangle1_1)
REM _____________________________________________________________________________

For a = 1 to 61 step 1
For b = 2 to 6 step 2
' Only even-numbered triangles (_2, _4, _6) are searched as neighbours here. For a=18 and b=2 the
' name is "triangle18_2".
triangle = "triangle" + a.tostring + "_" + b.tostring
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
' Only disabled triangles lying above socle1 by at least one triangle height count as neighbours.
' Pieces still waiting on the base are ignored.
If ctrl.Enabled = false And ctrl.Top<socle1.top-triangle1_1.height Then
' MID from position 9 skips the eight letters of "triangle", so "triangle18_2" gives "18_2" and
' couleur1 becomes "coul18_2d". couleur_triangle() is then called with that name set.
couleur1 = "coul" + MID(triangle,9,12) + "d"
couleur_triangle()
' The first contact allows 10 pixels either way on both axes so that a rough drop still snaps. For
' example, a neighbour at left 100 accepts a drop with left from 120 to 140.
If triangle18_3.top-ctrl.top<=10 And triangle18_3.top-ctrl.top>=-10 And triangle18_3.left-(ctrl.left+30)<=10 and triangle18_3.left -(ctrl.left+30)>=-10 then
REM le triangle1 se pose alors sur le cot de couleur jaune
If couleur=1 or couleur=4  _
then
chiffre = "coul"+ MID(triangle,9,12) + "d"
chiffrage()
chiffre2d=chiffred
' Snapping to exact coordinates is what lets the later neighbour checks compare positions with =
' instead of a tolerance.
triangle18_3.top = ctrl.top
triangle18_3.left = ctrl.left+30
' Disabling marks the triangle as placed, and the other loops treat only disabled controls as
' neighbours.
triangle18_3.enabled = false
trg1 = 1

REM Le triangle3 reste gris si son autre c荏e se pose sur une couleur diff厄ente de la sienne elle ci d
Else
' A wrong colour sends the triangle back onto triangle18_2's position and leaves before any
' exercise window opens or the counter changes.
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
EXIT SUB
End if
End If
End If
End If
Next
Next
Next
REM _____________________________________________________________________________       
REM REM Si le triangle3 rencontre un cot de couleur bordeaux ( le 2 du triangle11_38)
REM _____________________________________________________________________________

If trg1 = 1 then
For c = 1 to 61 step 1
For d = 2 to 6 step 2
triangle2 = "triangle" + c.tostring + "_" + d.tostring
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = false then
couleur1 = "coul"+ MID(triangle2,9,12) + "g"
couleur_triangle()
' This needs an exact match with a placed triangle 30 pixels to the right, whose edge with suffix
' g must have colour 2 or 4.
If triangle18_3.left+30=ctrl2.left And triangle18_3.top=ctrl2.top then
REM le triangle1 roule sur le cot de couleur bordeaux
If couleur=2 or couleur=4 then
chiffre = "coul"+ MID(triangle2,9,12) + "g"
chiffrage()
chiffre3g=chiffreg
trd1 = 1
REM ATTENTION elle doit tre rouge si aucune autre couleur ne la touche la premi発e fois
Else 
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
' Re-enabling undoes the disable from the first snap, so the triangle can be picked up again.
triangle18_3.enabled = True
EXIT SUB
End if
End If
End If
End If
Next 
Next
Next
End If
REM _____________________________________________________________________________       
REM Si le triangle3 rencontre un cot de couleur bleu ( le 3 du triangle16_21)
REM _____________________________________________________________________________
If trg1 = 1 then
For f = 1 to 61 step 1
For g = 2 to 6 step 2
triangle3 = "triangle" + f.tostring + "_" + g.tostring
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = false then
couleur1 = "coul"+ MID(triangle3,9,12) + "h"
couleur_triangle()
' This looks for a placed triangle 53 pixels lower at the same left position. Its edge with suffix
' h must have colour 3 or 4.
If triangle18_3.top+53=ctrl3.top and triangle18_3.left=ctrl3.left then
REM le triangle1 roule sur le cot de couleur bordeaux
If couleur=3 or couleur=4 then
chiffre = "coul"+ MID(triangle3,9,12) + "h"
chiffrage()
chiffre4h=chiffreh
trh1 = 1
REM ATTENTION elle doit tre rouge si aucune autre couleur ne la touche la premi発e fois
Else 
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
End if
End If
End If
End If
Next 
Next
Next
End If
REM _____________________________________________________________________________       
REM ATTENTION ELLE PEUT TRES BIEN SE POSER NIMPORTE OU COMMME UN TRIANGLE NORMAL donc
Rem LORSQUELLE REMONTE SUR CELLES DEJA POSEES
REM ON CREE UNE NOUVELLE ZONE QUI LUI EST PERMISE 
REM je fais attention avec le fait que je soit obliger dutiliser le deuxieme et troisieme for et next pour verifier ligne par ligne le triangle_2_1
REM _____________________________________________________________________________
for h = 1 to 61 step 1
' Odd-numbered triangles (_1, _3, _5) are checked only for sitting on exactly the same spot, and
' any such overlap rejects the drop. The name test stops triangle18_3, itself odd-numbered, from
' matching itself.
For i = 1 to 5 step 2
triangle4 = "triangle" + h.tostring + "_" + i.tostring
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = false then
If triangle18_3.top=ctrl4.top  And triangle18_3.left=ctrl4.left and ctrl4.name <> "triangle18_3" then
triangle18_3.enabled = True
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
end if
End If
End If
Next
Next
Next
REM _____________________________________________________________________________       
REM POUR TROUVER LES CHIFFRAGE DES DE 1 2 1_2 2_3
REM _____________________________________________________________________________
REM cotegauche1
if trg1 = 1  then
' The exercise window opens only after every rejection check has passed, so a rejected drop never
' shows exercises.
dim angle1 as new calculseul
angle1.show()
If operation=1 then
angle1.chiffre1.text = chiffre2d
angle1.chiffre2.text = chiffre1g
angle1.signe1.text ="+"
elseif operation=2 then
' For subtraction the value that is greater by > goes first, so 9 and 3 give 9 - 3 rather than 3 -
' 9.
if chiffre2d>chiffre1g then
angle1.chiffre1.text = chiffre2d
angle1.chiffre2.text = chiffre1g
else
angle1.chiffre1.text = chiffre1g
angle1.chiffre2.text = chiffre2d
End If
angle1.signe1.text ="-"
elseif operation=3 then
Randomize
' Rnd() returns a value from 0 up to but not including 1, so Int(Rnd()*2+1) is 1 or 2, which picks
' the factor order at random.
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle1.chiffre1.text = chiffre2d
angle1.chiffre2.text = chiffre1g
else
angle1.chiffre1.text = chiffre1g
angle1.chiffre2.text = chiffre2d
End If
angle1.signe1.text ="x"
elseif operation=4 then
' Division also puts the greater value first, as subtraction does.
if chiffre2d>chiffre1g then
angle1.chiffre1.text = chiffre2d
angle1.chiffre2.text = chiffre1g
else
angle1.chiffre1.text = chiffre1g
angle1.chiffre2.text = chiffre2d
End If
angle1.signe1.text =":"
End If
REM cotedroitebordeau
If trd1 = 1  then
If operation=1 then
angle1.chiffre3.text = chiffre3g
angle1.chiffre4.text = chiffre1d
angle1.signe2.text ="+"
elseif operation=2 then
if chiffre3g>chiffre1d then
angle1.chiffre3.text = chiffre3g
angle1.chiffre4.text = chiffre1d
else
angle1.chiffre3.text = chiffre1d
angle1.chiffre4.text = chiffre3g
End If
angle1.signe2.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle1.chiffre3.text = chiffre3g
angle1.chiffre4.text = chiffre1d
else
angle1.chiffre3.text = chiffre1d
angle1.chiffre4.text = chiffre3g
End If
angle1.signe2.text ="x"
elseif operation=4 then
if chiffre3g>chiffre1d then
angle1.chiffre3.text = chiffre3g
angle1.chiffre4.text = chiffre1d
else
angle1.chiffre3.text = chiffre1d
angle1.chiffre4.text = chiffre3g
End If
angle1.signe2.text =":"
End If
End if
REM cotehaut bleu
If trh1 = 1  then
If operation=1 then
angle1.chiffre5.text = chiffre4h
angle1.chiffre6.text = chiffre1b
angle1.signe3.text ="+"
elseif operation=2 then
if chiffre4h>chiffre1b then
angle1.chiffre5.text = chiffre4h
angle1.chiffre6.text = chiffre1b
else
angle1.chiffre5.text = chiffre1b
angle1.chiffre6.text = chiffre4h
End If
angle1.signe3.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle1.chiffre5.text = chiffre4h
angle1.chiffre6.text = chiffre1b
else
angle1.chiffre5.text = chiffre1b
angle1.chiffre6.text = chiffre4h
End If
angle1.signe3.text ="x"
elseif operation=4 then
if chiffre4h>chiffre1b then
angle1.chiffre5.text = chiffre4h
angle1.chiffre6.text = chiffre1b
else
angle1.chiffre5.text = chiffre1b
angle1.chiffre6.text = chiffre4h
End If
angle1.signe3.text =":"
End If
End If
REM Si il y a pas de chiffre au cot bordeaux ou bleu
If trd1 = 0  then
' A side with no neighbour shows "/" and its answer box is disabled, so it cannot be filled in.
angle1.chiffre3.text  = "/"
angle1.chiffre4.text  = "/"
angle1.resultat2.text = "/"
angle1.resultat2.enabled = false
End If
If trh1 = 0  then
angle1.chiffre5.text = "/"
angle1.chiffre6.text = "/"
angle1.resultat3.text = "/"
angle1.resultat3.enabled = false
End If
' The total is disabled only when both extra sides are missing, since a single exercise has no
' total.
If trd1 = 0 and trh1 = 0  then
angle1.total.text    = "/"
angle1.total.enabled = false
End If
REM Les multiples lorsque que les triangles rencontre 煎 la fois les trois cot駸
REM COTE ROSE entre les triangles 1 et 3
If chiffremultiple = 1 then
' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x", such as "5
' x". The second and third pairs get it only for sides that matched.
angle1.m1.text = nombrechiffre.tostring + " x"
angle1.m2.text = nombrechiffre.tostring + " x"
if trd1 = 1  then
angle1.m3.text = nombrechiffre.tostring + " x"
angle1.m4.text = nombrechiffre.tostring + " x"
End If
if trh1 = 1  then
angle1.m5.text = nombrechiffre.tostring + " x"
angle1.m6.text = nombrechiffre.tostring + " x"
End If
End if
End If


REM ___________________________________________________________________________________
REM ___________________________________________________________________________________
REM ___________________________________________________________________________________
REM ___________________________________________________________________________________
REM ___________________________________________________________________________________


If trg1 = 0  then
' The second placement is tried only when the right-side snap did not happen. Here the triangle
' sits 30 pixels left of a placed one and meets its edge with suffix g, which must be colour 2 or
' 4.
For a = 1 to 61 step 1
For b = 2 to 6 step 2
triangle = "triangle" + a.tostring + "_" + b.tostring
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = false and ctrl.Top<socle1.top-triangle1_1.height  then
couleur1 = "coul" + MID(triangle,9,12) + "g"
couleur_triangle()
If triangle18_3.top-ctrl.top<=10 And triangle18_3.top-ctrl.top>=-10 And triangle18_3.left-(ctrl.left-30)<=10 and triangle18_3.left-(ctrl.left-30)>=-10 then
REM Le triangle3 roule sur le c荏e de couleur bordeaux
If couleur=2 or couleur=4  _
then
chiffre = "coul" + MID(triangle,9,12) + "g"
chiffrage()
chiffre2g=chiffreg
triangle18_3.top = ctrl.top
triangle18_3.left = ctrl.left-30
triangle18_3.enabled = false
trg2 = 1
gauche=1
Else
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
EXIT SUB
End if
End If
End If
End If
Next
Next
Next
If trg2 = 1 then
For c = 1 to 61 step 1
For d = 2 to 6 step 2
triangle2 = "triangle" + c.tostring + "_" + d.tostring
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = false then
couleur1 = "coul" + MID(triangle2,9,12) + "d"
couleur_triangle()
' The other side's neighbour must be exactly 30 pixels to the left and meet through its edge with
' suffix d, which must be colour 1 or 4.
If triangle18_3.left-30=ctrl2.left And triangle18_3.top=ctrl2.top then
REM le triangle1 roule sur le cot de couleur bordeaux
If couleur=1 or couleur=4 then
chiffre = "coul" + MID(triangle2,9,12) + "d"
chiffrage()
chiffre3d=chiffred
trd2 = 1
REM ATTENTION elle doit tre rouge si aucune autre couleur ne la touche la premi発e fois
Else
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
End if
End If
End If
End If
Next
Next
Next
End if
If trg2 = 1 then
For f = 1 to 61 step 1
For g = 2 to 6 step 2
triangle3 = "triangle" + f.tostring + "_" + g.tostring
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = false then
couleur1 = "coul"+ MID(triangle3,9,12) + "h"
couleur_triangle()
If triangle18_3.top+53=ctrl3.top and triangle18_3.left=ctrl3.left then
REM le triangle1 roule sur le cot de couleur bordeaux
If couleur=3 or couleur=4 then
chiffre = "coul"+ MID(triangle3,9,12) + "h"
chiffrage()
chiffre4h=chiffreh
trh2 = 1
REM ATTENTION elle doit tre rouge si aucune autre couleur ne la touche la premi発e fois
Else 
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
End if
End If
End If
End If
Next 
Next
Next
End if
REM _____________________________________________________________________________       
REM ATTENTION ELLE PEUT TRES BIEN SE POSER NIMPORTE OU COMMME UN TRIANGLE NORMAL donc
Rem LORSQUELLE REMONTE SUR CELLES DEJA POSEES
REM ON CREE UNE NOUVELLE ZONE QUI LUI EST PERMISE 
REM je fais attention avec le fait que je soit obliger dutiliser le deuxieme et troisieme for et next pour verifier ligne par ligne le triangle_2_1
REM _____________________________________________________________________________
for h = 1 to 61 step 1
' The overlap check runs again for this placement, before its window is opened.
For i = 1 to 5 step 2
triangle4 = "triangle" + h.tostring + "_" + i.tostring
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = false then
If triangle18_3.top=ctrl4.top  And triangle18_3.left=ctrl4.left and ctrl4.name <> "triangle18_3" then
triangle18_3.enabled = True
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
end if
End If
End If
Next
Next
Next
REM _____________________________________________________________________________       
REM POUR TROUVER LES CHIFFRAGE DES DE 1 2 1_2 2_3
REM _____________________________________________________________________________
REM cotegauche1
If trg2 = 1  then
' The operands are swapped compared with the first placement: chiffre2g pairs with chiffre1d, and
' chiffre3d pairs with chiffre1g.
dim angle2 as new calculseul
angle2.show()
If operation=1 then
angle2.chiffre1.text = chiffre2g
angle2.chiffre2.text = chiffre1d
angle2.signe1.text ="+"
elseif operation=2 then
if chiffre2g>chiffre1d then
angle2.chiffre1.text = chiffre2g
angle2.chiffre2.text = chiffre1d
else
angle2.chiffre1.text = chiffre1d
angle2.chiffre2.text = chiffre2g
End If
angle2.signe1.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle2.chiffre1.text = chiffre2g
angle2.chiffre2.text = chiffre1d
else
angle2.chiffre1.text = chiffre1d
angle2.chiffre2.text = chiffre2g
End If
angle2.signe1.text ="x"
elseif operation=4 then
if chiffre2g>chiffre1d then
angle2.chiffre1.text = chiffre2g
angle2.chiffre2.text = chiffre1d
else
angle2.chiffre1.text = chiffre1d
angle2.chiffre2.text = chiffre2g
End If
angle2.signe1.text =":"
End If
REM cotedroitebordeau
If trd2 = 1  then
If operation=1 then
angle2.chiffre3.text = chiffre3d
angle2.chiffre4.text = chiffre1g
angle2.signe2.text ="+"
elseif operation=2 then
if chiffre3d>chiffre1g then
angle2.chiffre3.text = chiffre3d
angle2.chiffre4.text = chiffre1g
else
angle2.chiffre3.text = chiffre1g
angle2.chiffre4.text = chiffre3d
End If
angle2.signe2.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle2.chiffre3.text = chiffre3d
angle2.chiffre4.text = chiffre1g
else
angle2.chiffre3.text = chiffre1g
angle2.chiffre4.text = chiffre3d
End If
angle2.signe2.text ="x"
elseif operation=4 then
if chiffre3d>chiffre1g then
angle2.chiffre3.text = chiffre3d
angle2.chiffre4.text = chiffre1g
else
angle2.chiffre3.text = chiffre1g
angle2.chiffre4.text = chiffre3d
End If
angle2.signe2.text =":"
End If
End if
REM cotehaut bleu
If trh2 = 1  then
If operation=1 then
angle2.chiffre5.text = chiffre4h
angle2.chiffre6.text = chiffre1b
angle2.signe3.text ="+"
elseif operation=2 then
if chiffre4h>chiffre1b then
angle2.chiffre5.text = chiffre4h
angle2.chiffre6.text = chiffre1b
else
angle2.chiffre5.text = chiffre1b
angle2.chiffre6.text = chiffre4h
End If
angle2.signe3.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle2.chiffre5.text = chiffre4h
angle2.chiffre6.text = chiffre1b
else
angle2.chiffre5.text = chiffre1b
angle2.chiffre6.text = chiffre4h
End If
angle2.signe3.text ="x"
elseif operation=4 then
if chiffre4h>chiffre1b then
angle2.chiffre5.text = chiffre4h
angle2.chiffre6.text = chiffre1b
else
angle2.chiffre5.text = chiffre1b
angle2.chiffre6.text = chiffre4h
End If
angle2.signe3.text =":"
End If
End If
REM Si il y a pas de chiffre au cot bordeaux ou bleu
If trd2 = 0  then
angle2.chiffre3.text  = "/"
angle2.chiffre4.text  = "/"
angle2.resultat2.text = "/"
angle2.resultat2.enabled = false
End If
If trh2 = 0  then
angle2.chiffre5.text = "/"
angle2.chiffre6.text = "/"
angle2.resultat3.text = "/"
angle2.resultat3.enabled = false
End If
If trd2 = 0 and trh2 = 0  then
angle2.total.text    = "/"
angle2.total.enabled = false
End If
REM Les multiples lorsque que les triangles rencontre 煎 la fois les trois cot駸
REM COTE ROSE entre les triangles 1 et 3
If chiffremultiple = 1 then
angle2.m1.text = nombrechiffre.tostring + " x"
angle2.m2.text = nombrechiffre.tostring + " x"
if trd2 = 1  then
angle2.m3.text = nombrechiffre.tostring + " x"
angle2.m4.text = nombrechiffre.tostring + " x"
End If
if trh2 = 1  then
angle2.m5.text = nombrechiffre.tostring + " x"
angle2.m6.text = nombrechiffre.tostring + " x"
End If
End if
End If
End if

REM __________________________________________________________________________________
REM __________________________________________________________________________________
REM __________________________________________________________________________________
REM __________________________________________________________________________________
REM __________________________________________________________________________________

REM Si le triangle3 rencontre de base aucun des trois c徑 zone grise alors
If trg1 = 0 and trg2 = 0 then
REM _____________________________________________________________________________       
REM si le triangle3 rencontre un cot de couleur bleu ( le 3 du triangle1_1)
REM _____________________________________________________________________________

For a = 1 to 61 step 1
' The third placement is tried only when neither side snap succeeded. The triangle goes 53 pixels
' above a placed one and meets its edge with suffix h, which must be colour 3 or 4.
For b = 2 to 6 step 2
triangle = "triangle" + a.tostring + "_" + b.tostring
For Each ctrl In Panel1.Controls
If ctrl.Name = triangle Then
If ctrl.Enabled = false and ctrl.Top<socle1.top-triangle1_1.height  then
couleur1 = "coul" + MID(triangle,9,12) + "h"
couleur_triangle()
' The allowed range is 10 pixels either way from 53 above the neighbour. For example, a neighbour
' with top 200 accepts drops with top from 137 to 157.
If triangle18_3.top-ctrl.top+53<=10 And triangle18_3.top-ctrl.top+53>=-10 And triangle18_3.left-ctrl.left<=10 and triangle18_3.left-ctrl.left>=-10 then
REM le triangle1 se pose alors sur le cot de couleur bleu
If couleur=3 or couleur=4  _
then
chiffre = "coul" + MID(triangle,9,12) + "h"
chiffrage()
chiffre2h=chiffreh
triangle18_3.top = ctrl.top-53
triangle18_3.left = ctrl.left
triangle18_3.enabled = false
trg3 = 1

REM Le triangle3 reste gris si son autre c荏e se pose sur une couleur diff厄ente de la sienne elle ci d
Else
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
EXIT SUB
End if
End If
End If
End If
Next
Next
Next
REM _____________________________________________________________________________       
REM REM Si le triangle3 rencontre un cot de couleur bordeaux ( le 2 du triangle11_38)
REM _____________________________________________________________________________

If trg3 = 1 then
For c = 1 to 61 step 1
For d = 2 to 6 step 2
triangle2 = "triangle" + c.tostring + "_" + d.tostring
For Each ctrl2 In Panel1.Controls
If ctrl2.Name = triangle2 Then
If ctrl2.Enabled = false then
couleur1 = "coul" + MID(triangle2,9,12) + "d"
couleur_triangle()
' Both side neighbours write trd3, so a match on either side turns on the second exercise line.
If triangle18_3.left-30=ctrl2.left And triangle18_3.top=ctrl2.top then
REM le triangle1 roule sur le cot de couleur bordeaux
If couleur=1 or couleur=4 then
chiffre = "coul" + MID(triangle2,9,12) + "d"
chiffrage()
chiffre3d=chiffred
trd3 = 1
REM ATTENTION elle doit tre rouge si aucune autre couleur ne la touche la premi発e fois
Else
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
End if
End If
End If
End If
Next
Next
Next
End if
REM _____________________________________________________________________________       
REM Si le triangle3 rencontre un cot de couleur bordeaux ( le 2 du triangle11_38)
REM _____________________________________________________________________________

If trg3 = 1 then
For f = 1 to 61 step 1
For g = 2 to 6 step 2
triangle3 = "triangle" + f.tostring + "_" + g.tostring
For Each ctrl3 In Panel1.Controls
If ctrl3.Name = triangle3 Then
If ctrl3.Enabled = false then
couleur1 = "coul" + MID(triangle3,9,12) + "g"
couleur_triangle()
If triangle18_3.left+30=ctrl3.left And triangle18_3.top=ctrl3.top then
REM le triangle1 roule sur le cot de couleur bordeaux
If couleur=2 or couleur=4 then
chiffre = "coul" + MID(triangle3,9,12) + "g"
chiffrage()
chiffre3g=chiffreg
trd3 = 1
REM ATTENTION elle doit tre rouge si aucune autre couleur ne la touche la premi発e fois
Else 
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
End if
End If
End If
End If
Next
Next
Next
End if
REM _____________________________________________________________________________       
REM ATTENTION ELLE PEUT TRES BIEN SE POSER NIMPORTE OU COMMME UN TRIANGLE NORMAL donc
Rem LORSQUELLE REMONTE SUR CELLES DEJA POSEES
REM ON CREE UNE NOUVELLE ZONE QUI LUI EST PERMISE 
REM je fais attention avec le fait que je soit obliger dutiliser le deuxieme et troisieme for et next pour verifier ligne par ligne le triangle_2_1
REM _____________________________________________________________________________
for h = 1 to 61 step 1
For i = 1 to 5 step 2
triangle4 = "triangle" + h.tostring + "_" + i.tostring
For Each ctrl4 In Panel1.Controls
If ctrl4.Name = triangle4 Then
If ctrl4.Enabled = false then
If triangle18_3.top=ctrl4.top  And triangle18_3.left=ctrl4.left and ctrl4.name <> "triangle18_3" then
triangle18_3.enabled = True
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
triangle18_3.enabled = True
EXIT SUB
end if
End If
End If
Next
Next
Next
REM _____________________________________________________________________________       
REM POUR TROUVER LES CHIFFRAGE DES DE 1 2 1_2 2_3
REM _____________________________________________________________________________
REM cotegauche1
If trg3 = 1  then
' Here chiffre2h pairs with chiffre1b in the first exercise line.
dim angle3 as new calculseul
angle3.show()
If operation=1 then
angle3.chiffre1.text = chiffre2h
angle3.chiffre2.text = chiffre1b
angle3.signe1.text ="+"
elseif operation=2 then
if chiffre2h>chiffre1b then
angle3.chiffre1.text = chiffre2h
angle3.chiffre2.text = chiffre1b
else
angle3.chiffre1.text = chiffre1b
angle3.chiffre2.text = chiffre2h
End If
angle3.signe1.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle3.chiffre1.text = chiffre2h
angle3.chiffre2.text = chiffre1b
else
angle3.chiffre1.text = chiffre1b
angle3.chiffre2.text = chiffre2h
End If
angle3.signe1.text ="x"
elseif operation=4 then
if chiffre2h>chiffre1b then
angle3.chiffre1.text = chiffre2h
angle3.chiffre2.text = chiffre1b
else
angle3.chiffre1.text = chiffre1b
angle3.chiffre2.text = chiffre2h
End If
angle3.signe1.text =":"
End If
REM cotedroitebordeau
If trd3 = 1  then
If operation=1 then
angle3.chiffre3.text = chiffre3d
angle3.chiffre4.text = chiffre1g
angle3.signe2.text ="+"
elseif operation=2 then
if chiffre3d>chiffre1g then
angle3.chiffre3.text = chiffre3d
angle3.chiffre4.text = chiffre1g
else
angle3.chiffre3.text = chiffre1g
angle3.chiffre4.text = chiffre3d
End If
angle3.signe2.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle3.chiffre3.text = chiffre3d
angle3.chiffre4.text = chiffre1g
else
angle3.chiffre3.text = chiffre1g
angle3.chiffre4.text = chiffre3d
End If
angle3.signe2.text ="x"
elseif operation=4 then
if chiffre3d>chiffre1g then
angle3.chiffre3.text = chiffre3d
angle3.chiffre4.text = chiffre1g
else
angle3.chiffre3.text = chiffre1g
angle3.chiffre4.text = chiffre3d
End If
angle3.signe2.text =":"
End If
End if
REM cotehaut bleu
If trh3 = 1  then
If operation=1 then
angle3.chiffre5.text = chiffre4h
angle3.chiffre6.text = chiffre1b
angle3.signe3.text ="+"
elseif operation=2 then
if chiffre4h>chiffre1b then
angle3.chiffre5.text = chiffre4h
angle3.chiffre6.text = chiffre1b
else
angle3.chiffre5.text = chiffre1b
angle3.chiffre6.text = chiffre4h
End If
angle3.signe3.text ="-"
elseif operation=3 then
Randomize
mul = Int(Rnd() * 2 + 1)
If mul=1 then
angle3.chiffre5.text = chiffre4h
angle3.chiffre6.text = chiffre1b
else
angle3.chiffre5.text = chiffre1b
angle3.chiffre6.text = chiffre4h
End If
angle3.signe3.text ="x"
elseif operation=4 then
if chiffre4h>chiffre1b then
angle3.chiffre5.text = chiffre4h
angle3.chiffre6.text = chiffre1b
else
angle3.chiffre5.text = chiffre1b
angle3.chiffre6.text = chiffre4h
End If
angle3.signe3.text =":"
End If
End If
REM Si il y a pas de chiffre au cot bordeaux ou bleu
If trd3 = 0  then
angle3.chiffre3.text  = "/"
angle3.chiffre4.text  = "/"
angle3.resultat2.text = "/"
angle3.resultat2.enabled = false
End If
If trh3 = 0  then
angle3.chiffre5.text = "/"
angle3.chiffre6.text = "/"
angle3.resultat3.text = "/"
angle3.resultat3.enabled = false
End If
If trd3 = 0 and trh3 = 0  then
angle3.total.text    = "/"
angle3.total.enabled = false
End If
REM Les multiples lorsque que les triangles rencontre 煎 la fois les trois cot駸
REM COTE ROSE entre les triangles 1 et 3
If chiffremultiple = 1 then
angle3.m1.text = nombrechiffre.tostring + " x"
angle3.m2.text = nombrechiffre.tostring + " x"
if trd3 = 1  then
angle3.m3.text = nombrechiffre.tostring + " x"
angle3.m4.text = nombrechiffre.tostring + " x"
End If
if trh3 = 1  then
angle3.m5.text = nombrechiffre.tostring + " x"
angle3.m6.text = nombrechiffre.tostring + " x"
End If
End if
End If
End if
' The counter grows only when one of the three placements succeeded, since every rejected drop has
' already left the handler.
If trg1 = 1 or trg2 = 1 or trg3 = 1 then
compteurtriangle = compteurtriangle+1
compteur.text = compteurtriangle
End if

REM Si les 3 c徑 sont libre de toute rencontre sur le gris 
If trg1 = 0 and trg2 = 0 and trg3 = 0 then
' With no contact at all, the triangle goes back to triangle18_2's position. It was never disabled
' on this path, so it can still be moved.
triangle18_3.top = triangle18_2.top
triangle18_3.left = triangle18_2.left
end if

End Sub


End Class
