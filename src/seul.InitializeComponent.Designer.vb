Partial Class seul
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(seul))
        Me.triangle1_1 = New AxTransPicture.AxTransPictureCtl()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.timern2 = New System.Windows.Forms.Label()
        Me.valide = New System.Windows.Forms.Label()
        Me.cherche = New System.Windows.Forms.Label()
        Me.decompte = New System.Windows.Forms.Label()
        Me.scorepc = New System.Windows.Forms.Label()
        Me.scorenom = New System.Windows.Forms.Label()
        Me.nomscore2 = New System.Windows.Forms.Label()
        Me.pcscore2 = New System.Windows.Forms.Label()
        Me.pcscore = New System.Windows.Forms.Label()
        Me.nomscore = New System.Windows.Forms.Label()
        Me.nom11 = New System.Windows.Forms.Label()
        Me.nom1 = New System.Windows.Forms.Label()
        Me.signe = New System.Windows.Forms.Label()
        Me.compteur = New System.Windows.Forms.Label()
        Me.compteurtr1 = New System.Windows.Forms.Label()
        Me.triangle56_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle10_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle10_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle61_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle61_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle61_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle61_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle61_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle61_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle60_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle60_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle60_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle60_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle60_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle60_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle59_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle59_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle59_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle59_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle59_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle59_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle58_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle58_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle58_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle58_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle58_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle58_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle57_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle57_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle57_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle57_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle57_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle57_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle56_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle56_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle56_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle56_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle56_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle55_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle55_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle55_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle55_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle55_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle55_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle54_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle54_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle54_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle54_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle54_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle54_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle53_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle53_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle53_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle53_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle53_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle53_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle52_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle52_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle52_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle52_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle52_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle52_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle51_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle51_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle51_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle51_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle51_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle51_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle50_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle50_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle50_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle50_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle50_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle50_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle49_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle49_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle49_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle49_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle49_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle49_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle48_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle48_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle48_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle48_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle48_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle48_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle47_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle47_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle47_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle47_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle47_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle47_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle46_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle46_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle46_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle46_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle46_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle46_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle45_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle45_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle45_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle45_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle45_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle45_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle44_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle44_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle44_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle44_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle44_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle44_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle43_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle43_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle43_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle43_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle43_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle43_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle42_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle42_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle42_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle42_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle42_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle42_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle41_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle41_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle41_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle41_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle41_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle41_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle40_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle40_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle40_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle40_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle40_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle40_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle39_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle39_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle39_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle39_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle39_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle39_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle38_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle38_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle38_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle38_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle38_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle38_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle37_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle37_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle37_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle37_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle37_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle37_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle36_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle36_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle36_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle36_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle36_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle36_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle35_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle35_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle35_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle35_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle35_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle35_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle34_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle34_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle34_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle34_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle34_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle34_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle33_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle33_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle33_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle33_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle33_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle33_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle32_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle32_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle32_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle32_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle32_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle32_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle31_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle31_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle31_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle31_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle31_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle31_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle30_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle30_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle30_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle30_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle30_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle30_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle29_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle29_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle29_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle29_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle29_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle29_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle28_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle28_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle28_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle28_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle28_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle28_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle27_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle27_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle27_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle27_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle27_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle27_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle26_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle26_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle26_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle26_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle26_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle26_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle25_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle25_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle25_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle25_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle25_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle25_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle24_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle24_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle24_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle24_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle24_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle24_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle23_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle23_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle23_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle23_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle23_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle23_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle22_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle22_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle22_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle22_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle22_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle22_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle21_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle21_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle21_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle21_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle21_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle21_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle12_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle12_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle12_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle12_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle12_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle12_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle11_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle11_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle11_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle11_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle11_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle11_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle20_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle20_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle20_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle20_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle20_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle20_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle19_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle19_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle19_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle19_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle19_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle19_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle18_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle18_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle18_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle18_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle18_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle18_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle17_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle17_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle17_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle17_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle17_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle17_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle16_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle16_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle16_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle16_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle16_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle16_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle15_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle15_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle15_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle15_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle15_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle15_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle14_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle14_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle14_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle14_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle14_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle14_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle13_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle13_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle13_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle13_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle13_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle13_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle10_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle10_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle10_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle10_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle9_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle9_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle9_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle9_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle9_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle9_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle8_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle8_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle8_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle8_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle8_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle8_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle7_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle7_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle7_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle7_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle7_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle7_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle6_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle6_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle6_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle6_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle6_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle6_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle5_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle5_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle5_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle5_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle5_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle5_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle4_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle4_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle4_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle4_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle4_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle4_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle3_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle3_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle3_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle3_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle3_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle3_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle2_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle2_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle2_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle2_3 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle2_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle2_1 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle1_2 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle1_6 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle1_5 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle1_4 = New AxTransPicture.AxTransPictureCtl()
        Me.triangle1_3 = New AxTransPicture.AxTransPictureCtl()
        Me.socle1 = New System.Windows.Forms.Panel()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.triangle1_1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.Panel1.SuspendLayout
        CType(Me.triangle56_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle10_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle10_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle61_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle61_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle61_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle61_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle61_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle61_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle60_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle60_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle60_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle60_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle60_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle60_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle59_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle59_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle59_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle59_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle59_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle59_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle58_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle58_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle58_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle58_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle58_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle58_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle57_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle57_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle57_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle57_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle57_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle57_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle56_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle56_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle56_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle56_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle56_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle55_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle55_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle55_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle55_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle55_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle55_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle54_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle54_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle54_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle54_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle54_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle54_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle53_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle53_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle53_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle53_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle53_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle53_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle52_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle52_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle52_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle52_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle52_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle52_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle51_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle51_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle51_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle51_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle51_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle51_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle50_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle50_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle50_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle50_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle50_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle50_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle49_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle49_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle49_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle49_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle49_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle49_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle48_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle48_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle48_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle48_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle48_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle48_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle47_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle47_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle47_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle47_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle47_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle47_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle46_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle46_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle46_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle46_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle46_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle46_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle45_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle45_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle45_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle45_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle45_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle45_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle44_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle44_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle44_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle44_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle44_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle44_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle43_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle43_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle43_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle43_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle43_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle43_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle42_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle42_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle42_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle42_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle42_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle42_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle41_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle41_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle41_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle41_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle41_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle41_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle40_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle40_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle40_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle40_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle40_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle40_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle39_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle39_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle39_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle39_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle39_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle39_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle38_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle38_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle38_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle38_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle38_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle38_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle37_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle37_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle37_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle37_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle37_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle37_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle36_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle36_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle36_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle36_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle36_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle36_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle35_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle35_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle35_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle35_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle35_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle35_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle34_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle34_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle34_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle34_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle34_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle34_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle33_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle33_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle33_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle33_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle33_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle33_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle32_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle32_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle32_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle32_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle32_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle32_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle31_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle31_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle31_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle31_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle31_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle31_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle30_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle30_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle30_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle30_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle30_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle30_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle29_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle29_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle29_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle29_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle29_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle29_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle28_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle28_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle28_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle28_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle28_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle28_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle27_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle27_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle27_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle27_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle27_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle27_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle26_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle26_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle26_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle26_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle26_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle26_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle25_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle25_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle25_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle25_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle25_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle25_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle24_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle24_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle24_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle24_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle24_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle24_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle23_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle23_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle23_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle23_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle23_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle23_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle22_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle22_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle22_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle22_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle22_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle22_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle21_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle21_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle21_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle21_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle21_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle21_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle12_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle12_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle12_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle12_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle12_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle12_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle11_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle11_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle11_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle11_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle11_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle11_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle20_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle20_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle20_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle20_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle20_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle20_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle19_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle19_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle19_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle19_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle19_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle19_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle18_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle18_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle18_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle18_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle18_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle18_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle17_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle17_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle17_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle17_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle17_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle17_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle16_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle16_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle16_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle16_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle16_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle16_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle15_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle15_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle15_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle15_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle15_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle15_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle14_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle14_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle14_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle14_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle14_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle14_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle13_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle13_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle13_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle13_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle13_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle13_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle10_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle10_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle10_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle10_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle9_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle9_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle9_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle9_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle9_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle9_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle8_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle8_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle8_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle8_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle8_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle8_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle7_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle7_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle7_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle7_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle7_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle7_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle6_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle6_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle6_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle6_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle6_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle6_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle5_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle5_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle5_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle5_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle5_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle5_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle4_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle4_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle4_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle4_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle4_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle4_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle3_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle3_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle3_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle3_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle3_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle3_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle2_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle2_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle2_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle2_3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle2_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle2_1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle1_2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle1_6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle1_5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle1_4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.triangle1_3,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'triangle1_1
        '
        Me.triangle1_1.AllowDrop = true
        Me.triangle1_1.ContainingControl = Me
        Me.triangle1_1.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_1.Name = "triangle1_1"
        Me.triangle1_1.OcxState = CType(resources.GetObject("triangle1_1.OcxState"),System.Windows.Forms.AxHost.State)
        Me.triangle1_1.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_1.TabIndex = 3
        Me.triangle1_1.Visible = false
        '
        'Panel1
        '
        Me.Panel1.AllowDrop = true
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.CausesValidation = false
        InitializeComponentPart2
        InitializeComponentPart3
        InitializeComponentPart4
        InitializeComponentPart5
        InitializeComponentPart6
        InitializeComponentPart7
        InitializeComponentPart8
    End Sub

End Class
