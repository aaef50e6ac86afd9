Partial Class seul
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(seul))
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.timern2, Me.valide, Me.cherche, Me.decompte, Me.scorepc, Me.scorenom, Me.nomscore2, Me.pcscore2, Me.pcscore, Me.nomscore, Me.nom11, Me.nom1, Me.signe, Me.compteur, Me.compteurtr1, Me.triangle56_6, Me.triangle10_6, Me.triangle10_5, Me.triangle61_6, Me.triangle61_5, Me.triangle61_4, Me.triangle61_3, Me.triangle61_2, Me.triangle61_1, Me.triangle60_6, Me.triangle60_5, Me.triangle60_4, Me.triangle60_3, Me.triangle60_2, Me.triangle60_1, Me.triangle59_6, Me.triangle59_5, Me.triangle59_4, Me.triangle59_3, Me.triangle59_2, Me.triangle59_1, Me.triangle58_6, Me.triangle58_5, Me.triangle58_4, Me.triangle58_3, Me.triangle58_2, Me.triangle58_1, Me.triangle57_6, Me.triangle57_5, Me.triangle57_4, Me.triangle57_3, Me.triangle57_2, Me.triangle57_1, Me.triangle56_5, Me.triangle56_4, Me.triangle56_3, Me.triangle56_2, Me.triangle56_1, Me.triangle55_6, Me.triangle55_5, Me.triangle55_4, Me.triangle55_3, Me.triangle55_2, Me.triangle55_1, Me.triangle54_6, Me.triangle54_5, Me.triangle54_4, Me.triangle54_3, Me.triangle54_2, Me.triangle54_1, Me.triangle53_6, Me.triangle53_5, Me.triangle53_4, Me.triangle53_3, Me.triangle53_2, Me.triangle53_1, Me.triangle52_6, Me.triangle52_5, Me.triangle52_4, Me.triangle52_3, Me.triangle52_2, Me.triangle52_1, Me.triangle51_6, Me.triangle51_5, Me.triangle51_4, Me.triangle51_3, Me.triangle51_2, Me.triangle51_1, Me.triangle50_6, Me.triangle50_5, Me.triangle50_4, Me.triangle50_3, Me.triangle50_2, Me.triangle50_1, Me.triangle49_6, Me.triangle49_5, Me.triangle49_4, Me.triangle49_3, Me.triangle49_2, Me.triangle49_1, Me.triangle48_6, Me.triangle48_5, Me.triangle48_4, Me.triangle48_3, Me.triangle48_2, Me.triangle48_1, Me.triangle47_6, Me.triangle47_5, Me.triangle47_4, Me.triangle47_3, Me.triangle47_2, Me.triangle47_1, Me.triangle46_6, Me.triangle46_5, Me.triangle46_4, Me.triangle46_3, Me.triangle46_2, Me.triangle46_1, Me.triangle45_6, Me.triangle45_5, Me.triangle45_4, Me.triangle45_3, Me.triangle45_2, Me.triangle45_1, Me.triangle44_6, Me.triangle44_5, Me.triangle44_4, Me.triangle44_3, Me.triangle44_2, Me.triangle44_1, Me.triangle43_6, Me.triangle43_5, Me.triangle43_4, Me.triangle43_3, Me.triangle43_2, Me.triangle43_1, Me.triangle42_6, Me.triangle42_5, Me.triangle42_4, Me.triangle42_3, Me.triangle42_2, Me.triangle42_1, Me.triangle41_6, Me.triangle41_5, Me.triangle41_4, Me.triangle41_3, Me.triangle41_2, Me.triangle41_1, Me.triangle40_6, Me.triangle40_5, Me.triangle40_4, Me.triangle40_3, Me.triangle40_2, Me.triangle40_1, Me.triangle39_6, Me.triangle39_5, Me.triangle39_4, Me.triangle39_3, Me.triangle39_2, Me.triangle39_1, Me.triangle38_6, Me.triangle38_5, Me.triangle38_4, Me.triangle38_3, Me.triangle38_2, Me.triangle38_1, Me.triangle37_6, Me.triangle37_5, Me.triangle37_4, Me.triangle37_3, Me.triangle37_2, Me.triangle37_1, Me.triangle36_6, Me.triangle36_5, Me.triangle36_4, Me.triangle36_3, Me.triangle36_2, Me.triangle36_1, Me.triangle35_6, Me.triangle35_5, Me.triangle35_4, Me.triangle35_3, Me.triangle35_2, Me.triangle35_1, Me.triangle34_6, Me.triangle34_5, Me.triangle34_4, Me.triangle34_3, Me.triangle34_2, Me.triangle34_1, Me.triangle33_6, Me.triangle33_5, Me.triangle33_4, Me.triangle33_3, Me.triangle33_2, Me.triangle33_1, Me.triangle32_6, Me.triangle32_5, Me.triangle32_4, Me.triangle32_3, Me.triangle32_2, Me.triangle32_1, Me.triangle31_6, Me.triangle31_5, Me.triangle31_4, Me.triangle31_3, Me.triangle31_2, Me.triangle31_1, Me.triangle30_6, Me.triangle30_5, Me.triangle30_4, Me.triangle30_3, Me.triangle30_2, Me.triangle30_1, Me.triangle29_6, Me.triangle29_5, Me.triangle29_4, Me.triangle29_3, Me.triangle29_2, Me.triangle29_1, Me.triangle28_6, Me.triangle28_5, Me.triangle28_4, Me.triangle28_3, Me.triangle28_2, Me.triangle28_1, Me.triangle27_6, Me.triangle27_5, Me.triangle27_4, Me.triangle27_3, Me.triangle27_2, Me.triangle27_1, Me.triangle26_6, Me.triangle26_5, Me.triangle26_4, Me.triangle26_3, Me.triangle26_2, Me.triangle26_1, Me.triangle25_6, Me.triangle25_5, Me.triangle25_4, Me.triangle25_3, Me.triangle25_2, Me.triangle25_1, Me.triangle24_6, Me.triangle24_5, Me.triangle24_4, Me.triangle24_3, Me.triangle24_2, Me.triangle24_1, Me.triangle23_6, Me.triangle23_5, Me.triangle23_4, Me.triangle23_3, Me.triangle23_2, Me.triangle23_1, Me.triangle22_6, Me.triangle22_5, Me.triangle22_4, Me.triangle22_3, Me.triangle22_2, Me.triangle22_1, Me.triangle21_6, Me.triangle21_5, Me.triangle21_4, Me.triangle21_3, Me.triangle21_2, Me.triangle21_1, Me.triangle12_6, Me.triangle12_5, Me.triangle12_4, Me.triangle12_3, Me.triangle12_2, Me.triangle12_1, Me.triangle11_6, Me.triangle11_5, Me.triangle11_4, Me.triangle11_3, Me.triangle11_2, Me.triangle11_1, Me.triangle20_6, Me.triangle20_5, Me.triangle20_4, Me.triangle20_3, Me.triangle20_2, Me.triangle20_1, Me.triangle19_6, Me.triangle19_5, Me.triangle19_4, Me.triangle19_3, Me.triangle19_2, Me.triangle19_1, Me.triangle18_6, Me.triangle18_5, Me.triangle18_4, Me.triangle18_3, Me.triangle18_2, Me.triangle18_1, Me.triangle17_6, Me.triangle17_5, Me.triangle17_4, Me.triangle17_3, Me.triangle17_2, Me.triangle17_1, Me.triangle16_6, Me.triangle16_5, Me.triangle16_4, Me.triangle16_3, Me.triangle16_2, Me.triangle16_1, Me.triangle15_6, Me.triangle15_5, Me.triangle15_4, Me.triangle15_3, Me.triangle15_2, Me.triangle15_1, Me.triangle14_6, Me.triangle14_5, Me.triangle14_4, Me.triangle14_3, Me.triangle14_2, Me.triangle14_1, Me.triangle13_6, Me.triangle13_5, Me.triangle13_4, Me.triangle13_3, Me.triangle13_2, Me.triangle13_1, Me.triangle10_4, Me.triangle10_3, Me.triangle10_2, Me.triangle10_1, Me.triangle9_6, Me.triangle9_5, Me.triangle9_4, Me.triangle9_3, Me.triangle9_2, Me.triangle9_1, Me.triangle8_6, Me.triangle8_5, Me.triangle8_4, Me.triangle8_3, Me.triangle8_2, Me.triangle8_1, Me.triangle7_6, Me.triangle7_5, Me.triangle7_4, Me.triangle7_3, Me.triangle7_2, Me.triangle7_1, Me.triangle6_6, Me.triangle6_5, Me.triangle6_4, Me.triangle6_3, Me.triangle6_2, Me.triangle6_1, Me.triangle5_6, Me.triangle5_5, Me.triangle5_4, Me.triangle5_3, Me.triangle5_2, Me.triangle5_1, Me.triangle4_6, Me.triangle4_5, Me.triangle4_4, Me.triangle4_3, Me.triangle4_2, Me.triangle4_1, Me.triangle3_6, Me.triangle3_5, Me.triangle3_4, Me.triangle3_3, Me.triangle3_2, Me.triangle3_1, Me.triangle2_6, Me.triangle2_5, Me.triangle2_4, Me.triangle2_3, Me.triangle2_2, Me.triangle2_1, Me.triangle1_2, Me.triangle1_6, Me.triangle1_5, Me.triangle1_4, Me.triangle1_3, Me.triangle1_1, Me.socle1})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.ForeColor = System.Drawing.Color.Transparent
        Me.Panel1.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(664, 462)
        Me.Panel1.TabIndex = 4
        '
        'timern2
        '
        Me.timern2.AllowDrop = True
        Me.timern2.BackColor = System.Drawing.Color.Transparent
        Me.timern2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.timern2.ForeColor = System.Drawing.Color.Black
        Me.timern2.Location = New System.Drawing.Point(225, 385)
        Me.timern2.Name = "timern2"
        Me.timern2.Size = New System.Drawing.Size(97, 40)
        Me.timern2.TabIndex = 391
        Me.timern2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'valide
        '
        Me.valide.AllowDrop = True
        Me.valide.BackColor = System.Drawing.Color.Transparent
        Me.valide.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.valide.ForeColor = System.Drawing.Color.Black
        Me.valide.Location = New System.Drawing.Point(86, 408)
        Me.valide.Name = "valide"
        Me.valide.Size = New System.Drawing.Size(40, 40)
        Me.valide.TabIndex = 390
        Me.valide.Text = "1"
        Me.valide.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.valide.Visible = False
        '
        'cherche
        '
        Me.cherche.AllowDrop = True
        Me.cherche.BackColor = System.Drawing.Color.Transparent
        Me.cherche.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cherche.ForeColor = System.Drawing.Color.Black
        Me.cherche.Location = New System.Drawing.Point(150, 364)
        Me.cherche.Name = "cherche"
        Me.cherche.Size = New System.Drawing.Size(40, 40)
        Me.cherche.TabIndex = 389
        Me.cherche.Text = "Je cherche..."
        Me.cherche.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'decompte
        '
        Me.decompte.BackColor = System.Drawing.Color.Transparent
        Me.decompte.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.decompte.ForeColor = System.Drawing.Color.Black
        Me.decompte.Location = New System.Drawing.Point(88, 366)
        Me.decompte.Name = "decompte"
        Me.decompte.Size = New System.Drawing.Size(46, 42)
        Me.decompte.TabIndex = 388
        Me.decompte.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.decompte.Visible = False
        '
        'scorepc
        '
        Me.scorepc.AllowDrop = True
        Me.scorepc.BackColor = System.Drawing.Color.Transparent
        Me.scorepc.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.scorepc.ForeColor = System.Drawing.Color.Black
        Me.scorepc.Location = New System.Drawing.Point(216, 352)
        Me.scorepc.Name = "scorepc"
        Me.scorepc.Size = New System.Drawing.Size(40, 40)
        Me.scorepc.TabIndex = 387
        Me.scorepc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'scorenom
        '
        Me.scorenom.AllowDrop = True
        Me.scorenom.BackColor = System.Drawing.Color.Transparent
        Me.scorenom.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.scorenom.ForeColor = System.Drawing.Color.Black
        Me.scorenom.Location = New System.Drawing.Point(176, 352)
        Me.scorenom.Name = "scorenom"
        Me.scorenom.Size = New System.Drawing.Size(40, 40)
        Me.scorenom.TabIndex = 386
        Me.scorenom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nomscore2
        '
        Me.nomscore2.AllowDrop = True
        Me.nomscore2.BackColor = System.Drawing.Color.Transparent
        Me.nomscore2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nomscore2.ForeColor = System.Drawing.Color.Black
        Me.nomscore2.Location = New System.Drawing.Point(547, 378)
        Me.nomscore2.Name = "nomscore2"
        Me.nomscore2.Size = New System.Drawing.Size(72, 32)
        Me.nomscore2.TabIndex = 385
        Me.nomscore2.Text = "0"
        Me.nomscore2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.nomscore2.Visible = False
        '
        'pcscore2
        '
        Me.pcscore2.AllowDrop = True
        Me.pcscore2.BackColor = System.Drawing.Color.Transparent
        Me.pcscore2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pcscore2.ForeColor = System.Drawing.Color.Black
        Me.pcscore2.Location = New System.Drawing.Point(552, 416)
        Me.pcscore2.Name = "pcscore2"
        Me.pcscore2.Size = New System.Drawing.Size(72, 32)
        Me.pcscore2.TabIndex = 384
        Me.pcscore2.Text = "0"
        Me.pcscore2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.pcscore2.Visible = False
        '
        'pcscore
        '
        Me.pcscore.AllowDrop = True
        Me.pcscore.BackColor = System.Drawing.Color.Transparent
        Me.pcscore.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pcscore.ForeColor = System.Drawing.Color.Black
        Me.pcscore.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.pcscore.Location = New System.Drawing.Point(464, 416)
        Me.pcscore.Name = "pcscore"
        Me.pcscore.Size = New System.Drawing.Size(72, 32)
        Me.pcscore.TabIndex = 383
        Me.pcscore.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.pcscore.Visible = False
        '
        'nomscore
        '
        Me.nomscore.AllowDrop = True
        Me.nomscore.BackColor = System.Drawing.Color.Transparent
        Me.nomscore.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nomscore.ForeColor = System.Drawing.Color.Black
        Me.nomscore.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.nomscore.Location = New System.Drawing.Point(464, 392)
        Me.nomscore.Name = "nomscore"
        Me.nomscore.Size = New System.Drawing.Size(72, 32)
        Me.nomscore.TabIndex = 382
        Me.nomscore.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.nomscore.Visible = False
        '
        'nom11
        '
        Me.nom11.AllowDrop = True
        Me.nom11.BackColor = System.Drawing.Color.Transparent
        Me.nom11.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nom11.ForeColor = System.Drawing.Color.Black
        Me.nom11.Location = New System.Drawing.Point(120, 360)
        Me.nom11.Name = "nom11"
        Me.nom11.Size = New System.Drawing.Size(40, 40)
        Me.nom11.TabIndex = 381
        Me.nom11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.nom11.Visible = False
        '
        'nom1
        '
        Me.nom1.AllowDrop = True
        Me.nom1.BackColor = System.Drawing.Color.Transparent
        Me.nom1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nom1.ForeColor = System.Drawing.Color.Black
        Me.nom1.Location = New System.Drawing.Point(128, 400)
        Me.nom1.Name = "nom1"
        Me.nom1.Size = New System.Drawing.Size(40, 40)
        Me.nom1.TabIndex = 380
        Me.nom1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'signe
        '
        Me.signe.AllowDrop = True
        Me.signe.BackColor = System.Drawing.Color.Transparent
        Me.signe.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.signe.ForeColor = System.Drawing.Color.Black
        Me.signe.Location = New System.Drawing.Point(408, 400)
        Me.signe.Name = "signe"
        Me.signe.Size = New System.Drawing.Size(40, 40)
        Me.signe.TabIndex = 379
        Me.signe.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'compteur
        '
        Me.compteur.AllowDrop = True
        Me.compteur.BackColor = System.Drawing.Color.Transparent
        Me.compteur.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.compteur.ForeColor = System.Drawing.Color.Black
        Me.compteur.Location = New System.Drawing.Point(208, 408)
        Me.compteur.Name = "compteur"
        Me.compteur.Size = New System.Drawing.Size(40, 40)
        Me.compteur.TabIndex = 378
        Me.compteur.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'compteurtr1
        '
        Me.compteurtr1.AllowDrop = True
        Me.compteurtr1.BackColor = System.Drawing.Color.Transparent
        Me.compteurtr1.Location = New System.Drawing.Point(408, 352)
        Me.compteurtr1.Name = "compteurtr1"
        Me.compteurtr1.Size = New System.Drawing.Size(72, 32)
        Me.compteurtr1.TabIndex = 377
        Me.compteurtr1.Visible = False
        '
        'triangle56_6
        '
        Me.triangle56_6.AllowDrop = True
        Me.triangle56_6.ContainingControl = Me
        Me.triangle56_6.Location = New System.Drawing.Point(352, 296)
        Me.triangle56_6.Name = "triangle56_6"
        Me.triangle56_6.OcxState = CType(resources.GetObject("triangle56_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle56_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle56_6.TabIndex = 342
        Me.triangle56_6.Visible = False
        '
        'triangle10_6
        '
        Me.triangle10_6.AllowDrop = True
        Me.triangle10_6.ContainingControl = Me
        Me.triangle10_6.Location = New System.Drawing.Point(599, 16)
        Me.triangle10_6.Name = "triangle10_6"
        Me.triangle10_6.OcxState = CType(resources.GetObject("triangle10_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle10_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle10_6.TabIndex = 374
        Me.triangle10_6.Visible = False
        '
        'triangle10_5
        '
        Me.triangle10_5.AllowDrop = True
        Me.triangle10_5.ContainingControl = Me
        Me.triangle10_5.Location = New System.Drawing.Point(603, 14)
        Me.triangle10_5.Name = "triangle10_5"
        Me.triangle10_5.OcxState = CType(resources.GetObject("triangle10_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle10_5.Size = New System.Drawing.Size(60, 53)
        Me.triangle10_5.TabIndex = 373
        Me.triangle10_5.Visible = False
        '
        'triangle61_6
        '
        Me.triangle61_6.AllowDrop = True
        Me.triangle61_6.ContainingControl = Me
        Me.triangle61_6.Location = New System.Drawing.Point(24, 352)
        Me.triangle61_6.Name = "triangle61_6"
        Me.triangle61_6.OcxState = CType(resources.GetObject("triangle61_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle61_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle61_6.TabIndex = 372
        Me.triangle61_6.Visible = False
        '
        'triangle61_5
        '
        Me.triangle61_5.AllowDrop = True
        Me.triangle61_5.ContainingControl = Me
        Me.triangle61_5.Location = New System.Drawing.Point(24, 352)
        Me.triangle61_5.Name = "triangle61_5"
        Me.triangle61_5.OcxState = CType(resources.GetObject("triangle61_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle61_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle61_5.TabIndex = 371
        Me.triangle61_5.Visible = False
        '
        'triangle61_4
        '
        Me.triangle61_4.AllowDrop = True
        Me.triangle61_4.ContainingControl = Me
        Me.triangle61_4.Location = New System.Drawing.Point(24, 352)
        Me.triangle61_4.Name = "triangle61_4"
        Me.triangle61_4.OcxState = CType(resources.GetObject("triangle61_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle61_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle61_4.TabIndex = 370
        Me.triangle61_4.Visible = False
        '
        'triangle61_3
        '
        Me.triangle61_3.AllowDrop = True
        Me.triangle61_3.ContainingControl = Me
        Me.triangle61_3.Location = New System.Drawing.Point(24, 352)
        Me.triangle61_3.Name = "triangle61_3"
        Me.triangle61_3.OcxState = CType(resources.GetObject("triangle61_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle61_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle61_3.TabIndex = 369
        Me.triangle61_3.Visible = False
        '
        'triangle61_2
        '
        Me.triangle61_2.AllowDrop = True
        Me.triangle61_2.ContainingControl = Me
        Me.triangle61_2.Location = New System.Drawing.Point(24, 352)
        Me.triangle61_2.Name = "triangle61_2"
        Me.triangle61_2.OcxState = CType(resources.GetObject("triangle61_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle61_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle61_2.TabIndex = 368
        Me.triangle61_2.Visible = False
        '
        'triangle61_1
        '
        Me.triangle61_1.AllowDrop = True
        Me.triangle61_1.ContainingControl = Me
        Me.triangle61_1.Location = New System.Drawing.Point(24, 352)
        Me.triangle61_1.Name = "triangle61_1"
        Me.triangle61_1.OcxState = CType(resources.GetObject("triangle61_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle61_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle61_1.TabIndex = 367
        Me.triangle61_1.Visible = False
        '
        'triangle60_6
        '
        Me.triangle60_6.AllowDrop = True
        Me.triangle60_6.ContainingControl = Me
        Me.triangle60_6.Location = New System.Drawing.Point(608, 296)
        Me.triangle60_6.Name = "triangle60_6"
        Me.triangle60_6.OcxState = CType(resources.GetObject("triangle60_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle60_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle60_6.TabIndex = 366
        Me.triangle60_6.Visible = False
        '
        'triangle60_5
        '
        Me.triangle60_5.AllowDrop = True
        Me.triangle60_5.ContainingControl = Me
        Me.triangle60_5.Location = New System.Drawing.Point(608, 296)
        Me.triangle60_5.Name = "triangle60_5"
        Me.triangle60_5.OcxState = CType(resources.GetObject("triangle60_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle60_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle60_5.TabIndex = 365
        Me.triangle60_5.Visible = False
        '
        'triangle60_4
        '
        Me.triangle60_4.AllowDrop = True
        Me.triangle60_4.ContainingControl = Me
        Me.triangle60_4.Location = New System.Drawing.Point(608, 296)
        Me.triangle60_4.Name = "triangle60_4"
        Me.triangle60_4.OcxState = CType(resources.GetObject("triangle60_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle60_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle60_4.TabIndex = 364
        Me.triangle60_4.Visible = False
        '
        'triangle60_3
        '
        Me.triangle60_3.AllowDrop = True
        Me.triangle60_3.ContainingControl = Me
        Me.triangle60_3.Location = New System.Drawing.Point(608, 296)
        Me.triangle60_3.Name = "triangle60_3"
        Me.triangle60_3.OcxState = CType(resources.GetObject("triangle60_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle60_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle60_3.TabIndex = 363
        Me.triangle60_3.Visible = False
        '
        'triangle60_2
        '
        Me.triangle60_2.AllowDrop = True
        Me.triangle60_2.ContainingControl = Me
        Me.triangle60_2.Location = New System.Drawing.Point(608, 296)
        Me.triangle60_2.Name = "triangle60_2"
        Me.triangle60_2.OcxState = CType(resources.GetObject("triangle60_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle60_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle60_2.TabIndex = 362
        Me.triangle60_2.Visible = False
        '
        'triangle60_1
        '
        Me.triangle60_1.AllowDrop = True
        Me.triangle60_1.ContainingControl = Me
        Me.triangle60_1.Location = New System.Drawing.Point(608, 296)
        Me.triangle60_1.Name = "triangle60_1"
        Me.triangle60_1.OcxState = CType(resources.GetObject("triangle60_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle60_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle60_1.TabIndex = 361
        Me.triangle60_1.Visible = False
        '
        'triangle59_6
        '
        Me.triangle59_6.AllowDrop = True
        Me.triangle59_6.ContainingControl = Me
        Me.triangle59_6.Location = New System.Drawing.Point(544, 296)
        Me.triangle59_6.Name = "triangle59_6"
        Me.triangle59_6.OcxState = CType(resources.GetObject("triangle59_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle59_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle59_6.TabIndex = 360
        Me.triangle59_6.Visible = False
        '
        'triangle59_5
        '
        Me.triangle59_5.AllowDrop = True
        Me.triangle59_5.ContainingControl = Me
        Me.triangle59_5.Location = New System.Drawing.Point(544, 296)
        Me.triangle59_5.Name = "triangle59_5"
        Me.triangle59_5.OcxState = CType(resources.GetObject("triangle59_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle59_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle59_5.TabIndex = 359
        Me.triangle59_5.Visible = False
        '
        'triangle59_4
        '
        Me.triangle59_4.AllowDrop = True
        Me.triangle59_4.ContainingControl = Me
        Me.triangle59_4.Location = New System.Drawing.Point(544, 296)
        Me.triangle59_4.Name = "triangle59_4"
        Me.triangle59_4.OcxState = CType(resources.GetObject("triangle59_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle59_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle59_4.TabIndex = 358
        Me.triangle59_4.Visible = False
        '
        'triangle59_3
        '
        Me.triangle59_3.AllowDrop = True
        Me.triangle59_3.ContainingControl = Me
        Me.triangle59_3.Location = New System.Drawing.Point(544, 296)
        Me.triangle59_3.Name = "triangle59_3"
        Me.triangle59_3.OcxState = CType(resources.GetObject("triangle59_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle59_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle59_3.TabIndex = 357
        Me.triangle59_3.Visible = False
        '
        'triangle59_2
        '
        Me.triangle59_2.AllowDrop = True
        Me.triangle59_2.ContainingControl = Me
        Me.triangle59_2.Location = New System.Drawing.Point(544, 296)
        Me.triangle59_2.Name = "triangle59_2"
        Me.triangle59_2.OcxState = CType(resources.GetObject("triangle59_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle59_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle59_2.TabIndex = 356
        Me.triangle59_2.Visible = False
        '
        'triangle59_1
        '
        Me.triangle59_1.AllowDrop = True
        Me.triangle59_1.ContainingControl = Me
        Me.triangle59_1.Location = New System.Drawing.Point(544, 296)
        Me.triangle59_1.Name = "triangle59_1"
        Me.triangle59_1.OcxState = CType(resources.GetObject("triangle59_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle59_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle59_1.TabIndex = 355
        Me.triangle59_1.Visible = False
        '
        'triangle58_6
        '
        Me.triangle58_6.AllowDrop = True
        Me.triangle58_6.ContainingControl = Me
        Me.triangle58_6.Location = New System.Drawing.Point(480, 296)
        Me.triangle58_6.Name = "triangle58_6"
        Me.triangle58_6.OcxState = CType(resources.GetObject("triangle58_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle58_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle58_6.TabIndex = 354
        Me.triangle58_6.Visible = False
        '
        'triangle58_5
        '
        Me.triangle58_5.AllowDrop = True
        Me.triangle58_5.ContainingControl = Me
        Me.triangle58_5.Location = New System.Drawing.Point(480, 296)
        Me.triangle58_5.Name = "triangle58_5"
        Me.triangle58_5.OcxState = CType(resources.GetObject("triangle58_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle58_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle58_5.TabIndex = 353
        Me.triangle58_5.Visible = False
        '
        'triangle58_4
        '
        Me.triangle58_4.AllowDrop = True
        Me.triangle58_4.ContainingControl = Me
        Me.triangle58_4.Location = New System.Drawing.Point(480, 296)
        Me.triangle58_4.Name = "triangle58_4"
        Me.triangle58_4.OcxState = CType(resources.GetObject("triangle58_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle58_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle58_4.TabIndex = 352
        Me.triangle58_4.Visible = False
        '
        'triangle58_3
        '
        Me.triangle58_3.AllowDrop = True
        Me.triangle58_3.ContainingControl = Me
        Me.triangle58_3.Location = New System.Drawing.Point(480, 296)
        Me.triangle58_3.Name = "triangle58_3"
        Me.triangle58_3.OcxState = CType(resources.GetObject("triangle58_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle58_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle58_3.TabIndex = 351
        Me.triangle58_3.Visible = False
        '
        'triangle58_2
        '
        Me.triangle58_2.AllowDrop = True
        Me.triangle58_2.ContainingControl = Me
        Me.triangle58_2.Location = New System.Drawing.Point(480, 296)
        Me.triangle58_2.Name = "triangle58_2"
        Me.triangle58_2.OcxState = CType(resources.GetObject("triangle58_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle58_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle58_2.TabIndex = 350
        Me.triangle58_2.Visible = False
        '
        'triangle58_1
        '
        Me.triangle58_1.AllowDrop = True
        Me.triangle58_1.ContainingControl = Me
        Me.triangle58_1.Location = New System.Drawing.Point(480, 296)
        Me.triangle58_1.Name = "triangle58_1"
        Me.triangle58_1.OcxState = CType(resources.GetObject("triangle58_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle58_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle58_1.TabIndex = 349
        Me.triangle58_1.Visible = False
        '
        'triangle57_6
        '
        Me.triangle57_6.AllowDrop = True
        Me.triangle57_6.ContainingControl = Me
        Me.triangle57_6.Location = New System.Drawing.Point(416, 296)
        Me.triangle57_6.Name = "triangle57_6"
        Me.triangle57_6.OcxState = CType(resources.GetObject("triangle57_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle57_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle57_6.TabIndex = 348
        Me.triangle57_6.Visible = False
        '
        'triangle57_5
        '
        Me.triangle57_5.AllowDrop = True
        Me.triangle57_5.ContainingControl = Me
        Me.triangle57_5.Location = New System.Drawing.Point(416, 296)
        Me.triangle57_5.Name = "triangle57_5"
        Me.triangle57_5.OcxState = CType(resources.GetObject("triangle57_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle57_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle57_5.TabIndex = 347
        Me.triangle57_5.Visible = False
        '
        'triangle57_4
        '
        Me.triangle57_4.AllowDrop = True
        Me.triangle57_4.ContainingControl = Me
        Me.triangle57_4.Location = New System.Drawing.Point(416, 296)
        Me.triangle57_4.Name = "triangle57_4"
        Me.triangle57_4.OcxState = CType(resources.GetObject("triangle57_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle57_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle57_4.TabIndex = 346
        Me.triangle57_4.Visible = False
        '
        'triangle57_3
        '
        Me.triangle57_3.AllowDrop = True
        Me.triangle57_3.ContainingControl = Me
        Me.triangle57_3.Location = New System.Drawing.Point(416, 296)
        Me.triangle57_3.Name = "triangle57_3"
        Me.triangle57_3.OcxState = CType(resources.GetObject("triangle57_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle57_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle57_3.TabIndex = 345
        Me.triangle57_3.Visible = False
        '
        'triangle57_2
        '
        Me.triangle57_2.AllowDrop = True
        Me.triangle57_2.ContainingControl = Me
        Me.triangle57_2.Location = New System.Drawing.Point(416, 296)
        Me.triangle57_2.Name = "triangle57_2"
        Me.triangle57_2.OcxState = CType(resources.GetObject("triangle57_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle57_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle57_2.TabIndex = 344
        Me.triangle57_2.Visible = False
        '
        'triangle57_1
        '
        Me.triangle57_1.AllowDrop = True
        Me.triangle57_1.ContainingControl = Me
        Me.triangle57_1.Location = New System.Drawing.Point(416, 296)
        Me.triangle57_1.Name = "triangle57_1"
        Me.triangle57_1.OcxState = CType(resources.GetObject("triangle57_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle57_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle57_1.TabIndex = 343
        Me.triangle57_1.Visible = False
        '
        'triangle56_5
        '
        Me.triangle56_5.AllowDrop = True
        Me.triangle56_5.ContainingControl = Me
        Me.triangle56_5.Location = New System.Drawing.Point(352, 296)
        Me.triangle56_5.Name = "triangle56_5"
        Me.triangle56_5.OcxState = CType(resources.GetObject("triangle56_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle56_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle56_5.TabIndex = 341
        Me.triangle56_5.Visible = False
        '
        'triangle56_4
        '
        Me.triangle56_4.AllowDrop = True
        Me.triangle56_4.ContainingControl = Me
        Me.triangle56_4.Location = New System.Drawing.Point(352, 296)
        Me.triangle56_4.Name = "triangle56_4"
        Me.triangle56_4.OcxState = CType(resources.GetObject("triangle56_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle56_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle56_4.TabIndex = 340
        Me.triangle56_4.Visible = False
        '
        'triangle56_3
        '
        Me.triangle56_3.AllowDrop = True
        Me.triangle56_3.ContainingControl = Me
        Me.triangle56_3.Location = New System.Drawing.Point(352, 296)
        Me.triangle56_3.Name = "triangle56_3"
        Me.triangle56_3.OcxState = CType(resources.GetObject("triangle56_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle56_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle56_3.TabIndex = 339
        Me.triangle56_3.Visible = False
        '
        'triangle56_2
        '
        Me.triangle56_2.AllowDrop = True
        Me.triangle56_2.ContainingControl = Me
        Me.triangle56_2.Location = New System.Drawing.Point(352, 296)
        Me.triangle56_2.Name = "triangle56_2"
        Me.triangle56_2.OcxState = CType(resources.GetObject("triangle56_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle56_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle56_2.TabIndex = 338
        Me.triangle56_2.Visible = False
        '
        'triangle56_1
        '
        Me.triangle56_1.AllowDrop = True
        Me.triangle56_1.ContainingControl = Me
        Me.triangle56_1.Location = New System.Drawing.Point(352, 296)
        Me.triangle56_1.Name = "triangle56_1"
        Me.triangle56_1.OcxState = CType(resources.GetObject("triangle56_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle56_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle56_1.TabIndex = 337
        Me.triangle56_1.Visible = False
        '
        'triangle55_6
        '
        Me.triangle55_6.AllowDrop = True
        Me.triangle55_6.ContainingControl = Me
        Me.triangle55_6.Location = New System.Drawing.Point(288, 296)
        Me.triangle55_6.Name = "triangle55_6"
        Me.triangle55_6.OcxState = CType(resources.GetObject("triangle55_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle55_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle55_6.TabIndex = 336
        Me.triangle55_6.Visible = False
        '
        'triangle55_5
        '
        Me.triangle55_5.AllowDrop = True
        Me.triangle55_5.ContainingControl = Me
        Me.triangle55_5.Location = New System.Drawing.Point(288, 296)
        Me.triangle55_5.Name = "triangle55_5"
        Me.triangle55_5.OcxState = CType(resources.GetObject("triangle55_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle55_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle55_5.TabIndex = 335
        Me.triangle55_5.Visible = False
        '
        'triangle55_4
        '
        Me.triangle55_4.AllowDrop = True
        Me.triangle55_4.ContainingControl = Me
        Me.triangle55_4.Location = New System.Drawing.Point(288, 296)
        Me.triangle55_4.Name = "triangle55_4"
        Me.triangle55_4.OcxState = CType(resources.GetObject("triangle55_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle55_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle55_4.TabIndex = 334
        Me.triangle55_4.Visible = False
        '
        'triangle55_3
        '
        Me.triangle55_3.AllowDrop = True
        Me.triangle55_3.ContainingControl = Me
        Me.triangle55_3.Location = New System.Drawing.Point(288, 296)
        Me.triangle55_3.Name = "triangle55_3"
        Me.triangle55_3.OcxState = CType(resources.GetObject("triangle55_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle55_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle55_3.TabIndex = 333
        Me.triangle55_3.Visible = False
        '
        'triangle55_2
        '
        Me.triangle55_2.AllowDrop = True
        Me.triangle55_2.ContainingControl = Me
        Me.triangle55_2.Location = New System.Drawing.Point(288, 296)
        Me.triangle55_2.Name = "triangle55_2"
        Me.triangle55_2.OcxState = CType(resources.GetObject("triangle55_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle55_2.Size = New System.Drawing.Size(60, 53)
    End Sub

End Class
