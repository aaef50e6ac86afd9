Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart7()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(jeua2))
        triangle7_5.AllowDrop = True
        triangle7_5.ContainingControl = Me
        triangle7_5.Location = New System.Drawing.Point(416, 16)
        triangle7_5.Name = "triangle7_5"
        triangle7_5.OcxState = CType(resources.GetObject("triangle7_5.OcxState"), System.Windows.Forms.AxHost.State)
        triangle7_5.Size = New System.Drawing.Size(60, 53)
        triangle7_5.TabIndex = 46
        triangle7_5.Visible = False
        triangle7_4.AllowDrop = True
        triangle7_4.ContainingControl = Me
        triangle7_4.Location = New System.Drawing.Point(416, 16)
        triangle7_4.Name = "triangle7_4"
        triangle7_4.OcxState = CType(resources.GetObject("triangle7_4.OcxState"), System.Windows.Forms.AxHost.State)
        triangle7_4.Size = New System.Drawing.Size(60, 53)
        triangle7_4.TabIndex = 45
        triangle7_4.Visible = False
        triangle7_3.AllowDrop = True
        triangle7_3.ContainingControl = Me
        triangle7_3.Location = New System.Drawing.Point(416, 16)
        triangle7_3.Name = "triangle7_3"
        triangle7_3.OcxState = CType(resources.GetObject("triangle7_3.OcxState"), System.Windows.Forms.AxHost.State)
        triangle7_3.Size = New System.Drawing.Size(60, 52)
        triangle7_3.TabIndex = 44
        triangle7_3.Visible = False
        triangle7_2.AllowDrop = True
        triangle7_2.ContainingControl = Me
        triangle7_2.Location = New System.Drawing.Point(416, 16)
        triangle7_2.Name = "triangle7_2"
        triangle7_2.OcxState = CType(resources.GetObject("triangle7_2.OcxState"), System.Windows.Forms.AxHost.State)
        triangle7_2.Size = New System.Drawing.Size(60, 53)
        triangle7_2.TabIndex = 43
        triangle7_2.Visible = False
        triangle7_1.AllowDrop = True
        triangle7_1.ContainingControl = Me
        triangle7_1.Location = New System.Drawing.Point(416, 16)
        triangle7_1.Name = "triangle7_1"
        triangle7_1.OcxState = CType(resources.GetObject("triangle7_1.OcxState"), System.Windows.Forms.AxHost.State)
        triangle7_1.Size = New System.Drawing.Size(60, 53)
        triangle7_1.TabIndex = 42
        triangle7_1.Visible = False
        triangle6_6.AllowDrop = True
        triangle6_6.ContainingControl = Me
        triangle6_6.Location = New System.Drawing.Point(352, 16)
        triangle6_6.Name = "triangle6_6"
        triangle6_6.OcxState = CType(resources.GetObject("triangle6_6.OcxState"), System.Windows.Forms.AxHost.State)
        triangle6_6.Size = New System.Drawing.Size(60, 52)
        triangle6_6.TabIndex = 41
        triangle6_6.Visible = False
        triangle6_5.AllowDrop = True
        triangle6_5.ContainingControl = Me
        triangle6_5.Location = New System.Drawing.Point(352, 16)
        triangle6_5.Name = "triangle6_5"
        triangle6_5.OcxState = CType(resources.GetObject("triangle6_5.OcxState"), System.Windows.Forms.AxHost.State)
        triangle6_5.Size = New System.Drawing.Size(60, 53)
        triangle6_5.TabIndex = 40
        triangle6_5.Visible = False
        triangle6_4.AllowDrop = True
        triangle6_4.ContainingControl = Me
        triangle6_4.Location = New System.Drawing.Point(352, 16)
        triangle6_4.Name = "triangle6_4"
        triangle6_4.OcxState = CType(resources.GetObject("triangle6_4.OcxState"), System.Windows.Forms.AxHost.State)
        triangle6_4.Size = New System.Drawing.Size(60, 53)
        triangle6_4.TabIndex = 39
        triangle6_4.Visible = False
        triangle6_3.AllowDrop = True
        triangle6_3.ContainingControl = Me
        triangle6_3.Location = New System.Drawing.Point(352, 16)
        triangle6_3.Name = "triangle6_3"
        triangle6_3.OcxState = CType(resources.GetObject("triangle6_3.OcxState"), System.Windows.Forms.AxHost.State)
        triangle6_3.Size = New System.Drawing.Size(60, 52)
        triangle6_3.TabIndex = 38
        triangle6_3.Visible = False
        triangle6_2.AllowDrop = True
        triangle6_2.ContainingControl = Me
        triangle6_2.Location = New System.Drawing.Point(352, 16)
        triangle6_2.Name = "triangle6_2"
        triangle6_2.OcxState = CType(resources.GetObject("triangle6_2.OcxState"), System.Windows.Forms.AxHost.State)
        triangle6_2.Size = New System.Drawing.Size(60, 53)
        triangle6_2.TabIndex = 37
        triangle6_2.Visible = False
        triangle6_1.AllowDrop = True
        triangle6_1.ContainingControl = Me
        triangle6_1.Location = New System.Drawing.Point(352, 16)
        triangle6_1.Name = "triangle6_1"
        triangle6_1.OcxState = CType(resources.GetObject("triangle6_1.OcxState"), System.Windows.Forms.AxHost.State)
        triangle6_1.Size = New System.Drawing.Size(60, 53)
        triangle6_1.TabIndex = 36
        triangle6_1.Visible = False
        triangle5_6.AllowDrop = True
        triangle5_6.ContainingControl = Me
        triangle5_6.Location = New System.Drawing.Point(288, 16)
        triangle5_6.Name = "triangle5_6"
        triangle5_6.OcxState = CType(resources.GetObject("triangle5_6.OcxState"), System.Windows.Forms.AxHost.State)
        triangle5_6.Size = New System.Drawing.Size(60, 53)
        triangle5_6.TabIndex = 35
        triangle5_6.Visible = False
        triangle5_5.AllowDrop = True
        triangle5_5.ContainingControl = Me
        triangle5_5.Location = New System.Drawing.Point(288, 16)
        triangle5_5.Name = "triangle5_5"
        triangle5_5.OcxState = CType(resources.GetObject("triangle5_5.OcxState"), System.Windows.Forms.AxHost.State)
        triangle5_5.Size = New System.Drawing.Size(60, 53)
        triangle5_5.TabIndex = 34
        triangle5_5.Visible = False
        triangle5_4.AllowDrop = True
        triangle5_4.ContainingControl = Me
        triangle5_4.Location = New System.Drawing.Point(288, 16)
        triangle5_4.Name = "triangle5_4"
        triangle5_4.OcxState = CType(resources.GetObject("triangle5_4.OcxState"), System.Windows.Forms.AxHost.State)
        triangle5_4.Size = New System.Drawing.Size(60, 52)
        triangle5_4.TabIndex = 33
        triangle5_4.Visible = False
        triangle5_3.AllowDrop = True
        triangle5_3.ContainingControl = Me
        triangle5_3.Location = New System.Drawing.Point(288, 16)
        triangle5_3.Name = "triangle5_3"
        triangle5_3.OcxState = CType(resources.GetObject("triangle5_3.OcxState"), System.Windows.Forms.AxHost.State)
        triangle5_3.Size = New System.Drawing.Size(60, 52)
        triangle5_3.TabIndex = 32
        triangle5_3.Visible = False
        triangle5_2.AllowDrop = True
        triangle5_2.ContainingControl = Me
        triangle5_2.Location = New System.Drawing.Point(288, 16)
        triangle5_2.Name = "triangle5_2"
        triangle5_2.OcxState = CType(resources.GetObject("triangle5_2.OcxState"), System.Windows.Forms.AxHost.State)
        triangle5_2.Size = New System.Drawing.Size(60, 53)
        triangle5_2.TabIndex = 31
        triangle5_2.Visible = False
        triangle5_1.AllowDrop = True
        triangle5_1.ContainingControl = Me
        triangle5_1.Location = New System.Drawing.Point(288, 16)
        triangle5_1.Name = "triangle5_1"
        triangle5_1.OcxState = CType(resources.GetObject("triangle5_1.OcxState"), System.Windows.Forms.AxHost.State)
        triangle5_1.Size = New System.Drawing.Size(60, 52)
        triangle5_1.TabIndex = 30
        triangle5_1.Visible = False
        triangle4_6.AllowDrop = True
        triangle4_6.ContainingControl = Me
        triangle4_6.Location = New System.Drawing.Point(224, 16)
        triangle4_6.Name = "triangle4_6"
        triangle4_6.OcxState = CType(resources.GetObject("triangle4_6.OcxState"), System.Windows.Forms.AxHost.State)
        triangle4_6.Size = New System.Drawing.Size(60, 53)
        triangle4_6.TabIndex = 29
        triangle4_6.Visible = False
        triangle4_5.AllowDrop = True
        triangle4_5.ContainingControl = Me
        triangle4_5.Location = New System.Drawing.Point(224, 16)
        triangle4_5.Name = "triangle4_5"
        triangle4_5.OcxState = CType(resources.GetObject("triangle4_5.OcxState"), System.Windows.Forms.AxHost.State)
        triangle4_5.Size = New System.Drawing.Size(60, 52)
        triangle4_5.TabIndex = 28
        triangle4_5.Visible = False
        triangle4_4.AllowDrop = True
        triangle4_4.ContainingControl = Me
        triangle4_4.Location = New System.Drawing.Point(224, 16)
        triangle4_4.Name = "triangle4_4"
        triangle4_4.OcxState = CType(resources.GetObject("triangle4_4.OcxState"), System.Windows.Forms.AxHost.State)
        triangle4_4.Size = New System.Drawing.Size(60, 52)
        triangle4_4.TabIndex = 27
        triangle4_4.Visible = False
        triangle4_3.AllowDrop = True
        triangle4_3.ContainingControl = Me
        triangle4_3.Location = New System.Drawing.Point(224, 16)
        triangle4_3.Name = "triangle4_3"
        triangle4_3.OcxState = CType(resources.GetObject("triangle4_3.OcxState"), System.Windows.Forms.AxHost.State)
        triangle4_3.Size = New System.Drawing.Size(60, 52)
        triangle4_3.TabIndex = 26
        triangle4_3.Visible = False
        triangle4_2.AllowDrop = True
        triangle4_2.ContainingControl = Me
        triangle4_2.Location = New System.Drawing.Point(224, 16)
        triangle4_2.Name = "triangle4_2"
        triangle4_2.OcxState = CType(resources.GetObject("triangle4_2.OcxState"), System.Windows.Forms.AxHost.State)
        triangle4_2.Size = New System.Drawing.Size(60, 53)
        triangle4_2.TabIndex = 25
        triangle4_2.Visible = False
        triangle4_1.AllowDrop = True
        triangle4_1.ContainingControl = Me
        triangle4_1.Location = New System.Drawing.Point(224, 16)
        triangle4_1.Name = "triangle4_1"
        triangle4_1.OcxState = CType(resources.GetObject("triangle4_1.OcxState"), System.Windows.Forms.AxHost.State)
        triangle4_1.Size = New System.Drawing.Size(60, 52)
        triangle4_1.TabIndex = 24
        triangle4_1.Visible = False
        triangle3_6.AllowDrop = True
        triangle3_6.ContainingControl = Me
        triangle3_6.Location = New System.Drawing.Point(160, 16)
        triangle3_6.Name = "triangle3_6"
        triangle3_6.OcxState = CType(resources.GetObject("triangle3_6.OcxState"), System.Windows.Forms.AxHost.State)
        triangle3_6.Size = New System.Drawing.Size(60, 53)
        triangle3_6.TabIndex = 23
        triangle3_6.Visible = False
        triangle3_5.AllowDrop = True
        triangle3_5.ContainingControl = Me
        triangle3_5.Location = New System.Drawing.Point(160, 16)
        triangle3_5.Name = "triangle3_5"
        triangle3_5.OcxState = CType(resources.GetObject("triangle3_5.OcxState"), System.Windows.Forms.AxHost.State)
        triangle3_5.Size = New System.Drawing.Size(60, 52)
        triangle3_5.TabIndex = 22
        triangle3_5.Visible = False
        triangle3_4.AllowDrop = True
        triangle3_4.ContainingControl = Me
        triangle3_4.Location = New System.Drawing.Point(160, 16)
        triangle3_4.Name = "triangle3_4"
        triangle3_4.OcxState = CType(resources.GetObject("triangle3_4.OcxState"), System.Windows.Forms.AxHost.State)
        triangle3_4.Size = New System.Drawing.Size(60, 52)
        triangle3_4.TabIndex = 21
        triangle3_4.Visible = False
        triangle3_3.AllowDrop = True
        triangle3_3.ContainingControl = Me
        triangle3_3.Location = New System.Drawing.Point(160, 16)
        triangle3_3.Name = "triangle3_3"
        triangle3_3.OcxState = CType(resources.GetObject("triangle3_3.OcxState"), System.Windows.Forms.AxHost.State)
        triangle3_3.Size = New System.Drawing.Size(60, 52)
        triangle3_3.TabIndex = 20
        triangle3_3.Visible = False
        triangle3_2.AllowDrop = True
        triangle3_2.ContainingControl = Me
        triangle3_2.Location = New System.Drawing.Point(160, 16)
        triangle3_2.Name = "triangle3_2"
        triangle3_2.OcxState = CType(resources.GetObject("triangle3_2.OcxState"), System.Windows.Forms.AxHost.State)
        triangle3_2.Size = New System.Drawing.Size(60, 53)
        triangle3_2.TabIndex = 19
        triangle3_2.Visible = False
        triangle3_1.AllowDrop = True
        triangle3_1.ContainingControl = Me
        triangle3_1.Location = New System.Drawing.Point(160, 16)
        triangle3_1.Name = "triangle3_1"
        triangle3_1.OcxState = CType(resources.GetObject("triangle3_1.OcxState"), System.Windows.Forms.AxHost.State)
        triangle3_1.Size = New System.Drawing.Size(60, 52)
        triangle3_1.TabIndex = 18
        triangle3_1.Visible = False
        triangle2_6.AllowDrop = True
        triangle2_6.ContainingControl = Me
        triangle2_6.Location = New System.Drawing.Point(88, 16)
        triangle2_6.Name = "triangle2_6"
        triangle2_6.OcxState = CType(resources.GetObject("triangle2_6.OcxState"), System.Windows.Forms.AxHost.State)
        triangle2_6.Size = New System.Drawing.Size(60, 53)
        triangle2_6.TabIndex = 17
        triangle2_6.Visible = False
        triangle2_5.AllowDrop = True
        triangle2_5.ContainingControl = Me
        triangle2_5.Location = New System.Drawing.Point(88, 16)
        triangle2_5.Name = "triangle2_5"
        triangle2_5.OcxState = CType(resources.GetObject("triangle2_5.OcxState"), System.Windows.Forms.AxHost.State)
        triangle2_5.Size = New System.Drawing.Size(60, 52)
        triangle2_5.TabIndex = 16
        triangle2_5.Visible = False
        triangle2_4.AllowDrop = True
        triangle2_4.ContainingControl = Me
        triangle2_4.Location = New System.Drawing.Point(88, 16)
        triangle2_4.Name = "triangle2_4"
        triangle2_4.OcxState = CType(resources.GetObject("triangle2_4.OcxState"), System.Windows.Forms.AxHost.State)
        triangle2_4.Size = New System.Drawing.Size(60, 52)
        triangle2_4.TabIndex = 15
        triangle2_4.Visible = False
        triangle2_3.AllowDrop = True
        triangle2_3.ContainingControl = Me
        triangle2_3.Location = New System.Drawing.Point(88, 16)
        triangle2_3.Name = "triangle2_3"
        triangle2_3.OcxState = CType(resources.GetObject("triangle2_3.OcxState"), System.Windows.Forms.AxHost.State)
        triangle2_3.Size = New System.Drawing.Size(60, 52)
        triangle2_3.TabIndex = 14
        triangle2_3.Visible = False
        triangle2_2.AllowDrop = True
        triangle2_2.ContainingControl = Me
        triangle2_2.Location = New System.Drawing.Point(88, 16)
        triangle2_2.Name = "triangle2_2"
        triangle2_2.OcxState = CType(resources.GetObject("triangle2_2.OcxState"), System.Windows.Forms.AxHost.State)
        triangle2_2.Size = New System.Drawing.Size(60, 53)
        triangle2_2.TabIndex = 13
        triangle2_2.Visible = False
        triangle2_1.AllowDrop = True
        triangle2_1.ContainingControl = Me
        triangle2_1.Location = New System.Drawing.Point(88, 16)
        triangle2_1.Name = "triangle2_1"
        triangle2_1.OcxState = CType(resources.GetObject("triangle2_1.OcxState"), System.Windows.Forms.AxHost.State)
        triangle2_1.Size = New System.Drawing.Size(60, 52)
        triangle2_1.TabIndex = 12
        triangle2_1.Visible = False
        triangle1_2.AllowDrop = True
        triangle1_2.Anchor = System.Windows.Forms.AnchorStyles.None
        triangle1_2.ContainingControl = Me
        triangle1_2.Location = New System.Drawing.Point(46, 40)
        triangle1_2.Name = "triangle1_2"
        triangle1_2.OcxState = CType(resources.GetObject("triangle1_2.OcxState"), System.Windows.Forms.AxHost.State)
        triangle1_2.Size = New System.Drawing.Size(60, 53)
        triangle1_2.TabIndex = 4
        triangle1_2.Visible = False
        triangle1_6.AllowDrop = True
        triangle1_6.ContainingControl = Me
        triangle1_6.Location = New System.Drawing.Point(24, 16)
        triangle1_6.Name = "triangle1_6"
        triangle1_6.OcxState = CType(resources.GetObject("triangle1_6.OcxState"), System.Windows.Forms.AxHost.State)
        triangle1_6.Size = New System.Drawing.Size(60, 53)
        triangle1_6.TabIndex = 8
        triangle1_6.Visible = False
        triangle1_5.AllowDrop = True
        triangle1_5.ContainingControl = Me
        triangle1_5.Location = New System.Drawing.Point(24, 8)
        triangle1_5.Name = "triangle1_5"
        triangle1_5.OcxState = CType(resources.GetObject("triangle1_5.OcxState"), System.Windows.Forms.AxHost.State)
        triangle1_5.Size = New System.Drawing.Size(60, 52)
        triangle1_5.TabIndex = 7
        triangle1_5.Visible = False
        triangle1_4.AllowDrop = True
        triangle1_4.ContainingControl = Me
        triangle1_4.Location = New System.Drawing.Point(24, 16)
        triangle1_4.Name = "triangle1_4"
        triangle1_4.OcxState = CType(resources.GetObject("triangle1_4.OcxState"), System.Windows.Forms.AxHost.State)
        triangle1_4.Size = New System.Drawing.Size(60, 52)
        triangle1_4.TabIndex = 6
        triangle1_4.Visible = False
        triangle1_3.AllowDrop = True
        triangle1_3.ContainingControl = Me
        triangle1_3.Location = New System.Drawing.Point(24, 16)
        triangle1_3.Name = "triangle1_3"
        triangle1_3.OcxState = CType(resources.GetObject("triangle1_3.OcxState"), System.Windows.Forms.AxHost.State)
        triangle1_3.Size = New System.Drawing.Size(60, 52)
        triangle1_3.TabIndex = 5
        triangle1_3.Visible = False
        triangle1_1.AllowDrop = True
        triangle1_1.ContainingControl = Me
        triangle1_1.Location = New System.Drawing.Point(24, 16)
        triangle1_1.Name = "triangle1_1"
        triangle1_1.OcxState = CType(resources.GetObject("triangle1_1.OcxState"), System.Windows.Forms.AxHost.State)
        triangle1_1.Size = New System.Drawing.Size(60, 52)
        triangle1_1.TabIndex = 3
        triangle1_1.Visible = False
        socle1.AllowDrop = True
        socle1.BackColor = System.Drawing.Color.Transparent
        socle1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        socle1.Location = New System.Drawing.Point(256, 392)
        socle1.Name = "socle1"
        socle1.Size = New System.Drawing.Size(144, 56)
        socle1.TabIndex = 376
        socle1.Visible = False
        Timer1.Interval = 1000
        Timer3.Interval = 1000
        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        BackColor = System.Drawing.Color.Cornsilk
        ClientSize = New System.Drawing.Size(664, 446)
        ControlBox = False
        Controls.AddRange(New System.Windows.Forms.Control() {Panel1})
        Name = "jeua2"
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = "ALVATRA"
        WindowState = System.Windows.Forms.FormWindowState.Maximized
        Panel1.ResumeLayout(False)
        CType(triangle56_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle10_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle10_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle61_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle61_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle61_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle61_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle61_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle61_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle60_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle60_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle60_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle60_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle60_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle60_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle59_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle59_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle59_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle59_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle59_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle59_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle58_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle58_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle58_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle58_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle58_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle58_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle57_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle57_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle57_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle57_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle57_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle57_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle56_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle56_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle56_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle56_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle56_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle55_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle55_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle55_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle55_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle55_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle55_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle54_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle54_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle54_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle54_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle54_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle54_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle53_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle53_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle53_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle53_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle53_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle53_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle52_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle52_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle52_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle52_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle52_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle52_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle51_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle51_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle51_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle51_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle51_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle51_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle50_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle50_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle50_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle50_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle50_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle50_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle49_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle49_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle49_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle49_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle49_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle49_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle48_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle48_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle48_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle48_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle48_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle48_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle47_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle47_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle47_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle47_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle47_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle47_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle46_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle46_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle46_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle46_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle46_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle46_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle45_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle45_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle45_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle45_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle45_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle45_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle44_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle44_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle44_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle44_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle44_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle44_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle43_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle43_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle43_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle43_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle43_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle43_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle42_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle42_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle42_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle42_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle42_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle42_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle41_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle41_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle41_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle41_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle41_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle41_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle40_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle40_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle40_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle40_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle40_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle40_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle39_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle39_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle39_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle39_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle39_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle39_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle38_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle38_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle38_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle38_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle38_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle38_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle37_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle37_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle37_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle37_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle37_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle37_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle36_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle36_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle36_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle36_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle36_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle36_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle35_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle35_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle35_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle35_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle35_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle35_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle34_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(triangle34_5, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

End Class
