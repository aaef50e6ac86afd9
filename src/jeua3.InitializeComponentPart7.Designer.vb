Partial Class jeua3
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart7()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(jeua3))
        '
        'triangle2_3
        '
        Me.triangle2_3.Name = "triangle2_3"
        Me.triangle2_3.OcxState = CType(resources.GetObject("triangle2_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle2_3.TabIndex = 14
        Me.triangle2_3.Visible = False
        '
        'triangle2_2
        '
        Me.triangle2_2.AllowDrop = True
        Me.triangle2_2.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_2.Name = "triangle2_2"
        Me.triangle2_2.OcxState = CType(resources.GetObject("triangle2_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle2_2.TabIndex = 13
        Me.triangle2_2.Visible = False
        '
        'triangle2_1
        '
        Me.triangle2_1.AllowDrop = True
        Me.triangle2_1.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_1.Name = "triangle2_1"
        Me.triangle2_1.OcxState = CType(resources.GetObject("triangle2_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_1.Size = New System.Drawing.Size(60, 52)
        Me.triangle2_1.TabIndex = 12
        Me.triangle2_1.Visible = False
        '
        'triangle1_2
        '
        Me.triangle1_2.AllowDrop = True
        Me.triangle1_2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.triangle1_2.Location = New System.Drawing.Point(30, 35)
        Me.triangle1_2.Name = "triangle1_2"
        Me.triangle1_2.OcxState = CType(resources.GetObject("triangle1_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle1_2.TabIndex = 4
        Me.triangle1_2.Visible = False
        '
        'triangle1_6
        '
        Me.triangle1_6.AllowDrop = True
        Me.triangle1_6.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_6.Name = "triangle1_6"
        Me.triangle1_6.OcxState = CType(resources.GetObject("triangle1_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_6.Size = New System.Drawing.Size(60, 53)
        Me.triangle1_6.TabIndex = 8
        Me.triangle1_6.Visible = False
        '
        'triangle1_5
        '
        Me.triangle1_5.AllowDrop = True
        Me.triangle1_5.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_5.Name = "triangle1_5"
        Me.triangle1_5.OcxState = CType(resources.GetObject("triangle1_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_5.TabIndex = 7
        Me.triangle1_5.Visible = False
        '
        'triangle1_4
        '
        Me.triangle1_4.AllowDrop = True
        Me.triangle1_4.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_4.Name = "triangle1_4"
        Me.triangle1_4.OcxState = CType(resources.GetObject("triangle1_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_4.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_4.TabIndex = 6
        Me.triangle1_4.Visible = False
        '
        'triangle1_3
        '
        Me.triangle1_3.AllowDrop = True
        Me.triangle1_3.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_3.Name = "triangle1_3"
        Me.triangle1_3.OcxState = CType(resources.GetObject("triangle1_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_3.TabIndex = 5
        Me.triangle1_3.Visible = False
        '
        'triangle1_1
        '
        Me.triangle1_1.AllowDrop = True
        Me.triangle1_1.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_1.Name = "triangle1_1"
        Me.triangle1_1.OcxState = CType(resources.GetObject("triangle1_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_1.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_1.TabIndex = 3
        Me.triangle1_1.Visible = False
        '
        'socle1
        '
        Me.socle1.AllowDrop = True
        Me.socle1.BackColor = System.Drawing.Color.Transparent
        Me.socle1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.socle1.Location = New System.Drawing.Point(256, 392)
        Me.socle1.Name = "socle1"
        Me.socle1.Size = New System.Drawing.Size(144, 56)
        Me.socle1.TabIndex = 376
        Me.socle1.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Timer2
        '
        Me.Timer2.Interval = 1000
        '
        'Timer3
        '
        Me.Timer3.Interval = 1000
        '
        'jeua3
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Cornsilk
        Me.ClientSize = New System.Drawing.Size(752, 454)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Name = "jeua3"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ALVATRA"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Panel1.ResumeLayout(False)
        CType(Me.triangle56_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle34_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle34_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle34_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle34_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle34_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle34_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle33_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle33_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle33_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle33_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle33_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle33_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle32_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle32_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle32_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle32_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle32_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle32_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle31_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle31_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle31_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle31_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle31_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle31_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle30_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle30_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle30_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle30_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle30_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle30_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle29_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle29_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle29_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle29_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle29_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle29_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle28_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle28_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle28_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle28_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle28_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle28_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle27_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle27_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle27_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle27_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle27_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle27_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle26_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle26_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle26_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle26_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle26_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle26_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle25_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle25_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle25_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle25_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle25_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle25_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle24_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle24_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle24_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle24_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle24_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle24_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle23_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle23_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle23_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle23_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle23_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle23_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle22_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle22_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle22_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle22_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle22_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle22_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle21_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle21_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle21_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle21_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle21_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle21_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle12_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle12_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle12_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle12_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle12_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle12_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle11_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle11_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle11_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle11_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle11_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle11_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle20_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle20_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle20_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle20_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle20_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle20_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle19_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle19_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle19_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle19_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle19_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle19_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle18_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle18_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle18_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle18_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle18_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle18_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle17_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle17_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle17_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle17_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle17_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle17_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle16_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle16_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle16_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle16_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle16_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle16_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle15_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle15_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle15_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle15_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle15_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle15_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle14_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle14_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle14_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle14_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle14_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle14_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle13_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle13_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle13_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle13_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle13_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle13_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle9_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle9_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle9_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle9_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle9_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle9_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle8_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle8_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle8_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle8_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle8_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle8_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle7_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle7_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle7_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle7_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle7_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle7_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle6_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle6_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle6_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle6_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle6_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle6_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle5_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle5_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle5_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle5_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle5_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle5_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle4_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle4_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle4_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle4_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle4_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle4_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle3_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle3_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle3_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle3_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle3_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle3_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle2_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle2_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle2_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle2_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle2_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle2_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle1_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle1_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle1_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle1_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle1_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle1_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
