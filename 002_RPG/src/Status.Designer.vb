Partial Class Status

#Region " Windows フォーム デザイナ生成コード "

   Public Sub New()
      MyBase.New()

      InitializeComponent()
   End Sub

   Private components As System.ComponentModel.IContainer

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         If Not (components Is Nothing) Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
   'Windows フォーム デザイナを使用して変更できます。  
   'コード エディタを使って変更しないでください。
   Private WithEvents Label2 As System.Windows.Forms.Label
   Private WithEvents Label3 As System.Windows.Forms.Label
   Private WithEvents Label4 As System.Windows.Forms.Label
   Private WithEvents Label5 As System.Windows.Forms.Label
   Private WithEvents Label6 As System.Windows.Forms.Label
   Private WithEvents Label7 As System.Windows.Forms.Label
   Private WithEvents Label8 As System.Windows.Forms.Label
   Private WithEvents Label9 As System.Windows.Forms.Label
   Private WithEvents Label10 As System.Windows.Forms.Label
   Private WithEvents Label11 As System.Windows.Forms.Label
   Private WithEvents Label21 As System.Windows.Forms.Label
   Private WithEvents Label22 As System.Windows.Forms.Label
   Private WithEvents Label26 As System.Windows.Forms.Label
   Private WithEvents Label27 As System.Windows.Forms.Label
   Private WithEvents Label28 As System.Windows.Forms.Label
   Private WithEvents Label32 As System.Windows.Forms.Label
   Private WithEvents Label33 As System.Windows.Forms.Label
   Private WithEvents Label34 As System.Windows.Forms.Label
   Private WithEvents exitStatus As System.Windows.Forms.Button
   Private WithEvents playerName As System.Windows.Forms.Label
   Private WithEvents lpValue As System.Windows.Forms.Label
   Private WithEvents tpValue As System.Windows.Forms.Label
   Private WithEvents opValue As System.Windows.Forms.Label
   Private WithEvents dpValue As System.Windows.Forms.Label
   Private WithEvents mvValue As System.Windows.Forms.Label
   Private WithEvents physicValue As System.Windows.Forms.Label
   Private WithEvents psychoValue As System.Windows.Forms.Label
   Private WithEvents strengthValue As System.Windows.Forms.Label
   Private WithEvents quicknessValue As System.Windows.Forms.Label
   Private WithEvents breakthroughValue As System.Windows.Forms.Label
   Private WithEvents fightsValue As System.Windows.Forms.Label
   Private WithEvents moneyValue As System.Windows.Forms.Label
   Private WithEvents guardName As System.Windows.Forms.Label
   Private WithEvents weaponName As System.Windows.Forms.Label
   Private WithEvents toolList As System.Windows.Forms.ListBox
   Private WithEvents currentAreaMap As System.Windows.Forms.PictureBox
   Private WithEvents useToolButton As System.Windows.Forms.Button
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.exitStatus = New System.Windows.Forms.Button
      Me.playerName = New System.Windows.Forms.Label
      Me.Label2 = New System.Windows.Forms.Label
      Me.Label3 = New System.Windows.Forms.Label
      Me.Label4 = New System.Windows.Forms.Label
      Me.Label5 = New System.Windows.Forms.Label
      Me.Label6 = New System.Windows.Forms.Label
      Me.Label7 = New System.Windows.Forms.Label
      Me.Label8 = New System.Windows.Forms.Label
      Me.Label9 = New System.Windows.Forms.Label
      Me.Label10 = New System.Windows.Forms.Label
      Me.Label11 = New System.Windows.Forms.Label
      Me.lpValue = New System.Windows.Forms.Label
      Me.tpValue = New System.Windows.Forms.Label
      Me.opValue = New System.Windows.Forms.Label
      Me.dpValue = New System.Windows.Forms.Label
      Me.mvValue = New System.Windows.Forms.Label
      Me.physicValue = New System.Windows.Forms.Label
      Me.psychoValue = New System.Windows.Forms.Label
      Me.strengthValue = New System.Windows.Forms.Label
      Me.quicknessValue = New System.Windows.Forms.Label
      Me.Label21 = New System.Windows.Forms.Label
      Me.Label22 = New System.Windows.Forms.Label
      Me.breakthroughValue = New System.Windows.Forms.Label
      Me.fightsValue = New System.Windows.Forms.Label
      Me.moneyValue = New System.Windows.Forms.Label
      Me.Label26 = New System.Windows.Forms.Label
      Me.Label27 = New System.Windows.Forms.Label
      Me.Label28 = New System.Windows.Forms.Label
      Me.guardName = New System.Windows.Forms.Label
      Me.weaponName = New System.Windows.Forms.Label
      Me.Label32 = New System.Windows.Forms.Label
      Me.Label33 = New System.Windows.Forms.Label
      Me.Label34 = New System.Windows.Forms.Label
      Me.toolList = New System.Windows.Forms.ListBox
      Me.currentAreaMap = New System.Windows.Forms.PictureBox
      Me.useToolButton = New System.Windows.Forms.Button
      Me.SuspendLayout()
      '
      'exitStatus
      '
      Me.exitStatus.BackColor = System.Drawing.SystemColors.Control
      Me.exitStatus.Location = New System.Drawing.Point(520, 8)
      Me.exitStatus.Name = "exitStatus"
      Me.exitStatus.Size = New System.Drawing.Size(104, 32)
      Me.exitStatus.TabIndex = 2
      Me.exitStatus.Text = "ゲームに戻る"
      '
      'playerName
      '
      Me.playerName.BackColor = System.Drawing.Color.Black
      Me.playerName.Font = New System.Drawing.Font("MS UI Gothic", 24.0!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.playerName.ForeColor = System.Drawing.Color.Yellow
      Me.playerName.Location = New System.Drawing.Point(8, 8)
      Me.playerName.Name = "playerName"
      Me.playerName.Size = New System.Drawing.Size(504, 32)
      Me.playerName.TabIndex = 3
      Me.playerName.Text = "PlayerName"
      '
      'Label2
      '
      Me.Label2.BackColor = System.Drawing.Color.LightCoral
      Me.Label2.Location = New System.Drawing.Point(8, 48)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(616, 1)
      Me.Label2.TabIndex = 4
      '
      'Label3
      '
      Me.Label3.ForeColor = System.Drawing.Color.LightCoral
      Me.Label3.Location = New System.Drawing.Point(8, 56)
      Me.Label3.Name = "Label3"
      Me.Label3.Size = New System.Drawing.Size(80, 16)
      Me.Label3.TabIndex = 5
      Me.Label3.Text = "LP(Now/Max)"
      '
      'Label4
      '
      Me.Label4.ForeColor = System.Drawing.Color.LightCoral
      Me.Label4.Location = New System.Drawing.Point(8, 96)
      Me.Label4.Name = "Label4"
      Me.Label4.Size = New System.Drawing.Size(80, 16)
      Me.Label4.TabIndex = 7
      Me.Label4.Text = "TP(Now/Max)"
      '
      'Label5
      '
      Me.Label5.ForeColor = System.Drawing.Color.LightCoral
      Me.Label5.Location = New System.Drawing.Point(8, 136)
      Me.Label5.Name = "Label5"
      Me.Label5.Size = New System.Drawing.Size(24, 16)
      Me.Label5.TabIndex = 9
      Me.Label5.Text = "OP"
      '
      'Label6
      '
      Me.Label6.ForeColor = System.Drawing.Color.LightCoral
      Me.Label6.Location = New System.Drawing.Point(8, 176)
      Me.Label6.Name = "Label6"
      Me.Label6.Size = New System.Drawing.Size(24, 16)
      Me.Label6.TabIndex = 11
      Me.Label6.Text = "DP"
      '
      'Label7
      '
      Me.Label7.ForeColor = System.Drawing.Color.LightCoral
      Me.Label7.Location = New System.Drawing.Point(8, 216)
      Me.Label7.Name = "Label7"
      Me.Label7.Size = New System.Drawing.Size(24, 16)
      Me.Label7.TabIndex = 13
      Me.Label7.Text = "MV"
      '
      'Label8
      '
      Me.Label8.ForeColor = System.Drawing.Color.LightCoral
      Me.Label8.Location = New System.Drawing.Point(112, 56)
      Me.Label8.Name = "Label8"
      Me.Label8.Size = New System.Drawing.Size(88, 16)
      Me.Label8.TabIndex = 15
      Me.Label8.Text = "PhysicalEnergy"
      '
      'Label9
      '
      Me.Label9.ForeColor = System.Drawing.Color.LightCoral
      Me.Label9.Location = New System.Drawing.Point(112, 96)
      Me.Label9.Name = "Label9"
      Me.Label9.Size = New System.Drawing.Size(80, 16)
      Me.Label9.TabIndex = 17
      Me.Label9.Text = "PsychicEnergy"
      '
      'Label10
      '
      Me.Label10.ForeColor = System.Drawing.Color.LightCoral
      Me.Label10.Location = New System.Drawing.Point(112, 136)
      Me.Label10.Name = "Label10"
      Me.Label10.Size = New System.Drawing.Size(56, 16)
      Me.Label10.TabIndex = 19
      Me.Label10.Text = "Strength"
      '
      'Label11
      '
      Me.Label11.ForeColor = System.Drawing.Color.LightCoral
      Me.Label11.Location = New System.Drawing.Point(112, 176)
      Me.Label11.Name = "Label11"
      Me.Label11.Size = New System.Drawing.Size(64, 16)
      Me.Label11.TabIndex = 21
      Me.Label11.Text = "Quickness"
      '
      'lpValue
      '
      Me.lpValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.lpValue.ForeColor = System.Drawing.Color.LightGreen
      Me.lpValue.Location = New System.Drawing.Point(8, 72)
      Me.lpValue.Name = "lpValue"
      Me.lpValue.Size = New System.Drawing.Size(96, 16)
      Me.lpValue.TabIndex = 6
      Me.lpValue.Text = "1000 / 1000"
      '
      'tpValue
      '
      Me.tpValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.tpValue.ForeColor = System.Drawing.Color.LightGreen
      Me.tpValue.Location = New System.Drawing.Point(8, 112)
      Me.tpValue.Name = "tpValue"
      Me.tpValue.Size = New System.Drawing.Size(96, 16)
      Me.tpValue.TabIndex = 8
      Me.tpValue.Text = "1000 / 1000"
      '
      'opValue
      '
      Me.opValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.opValue.ForeColor = System.Drawing.Color.LightGreen
      Me.opValue.Location = New System.Drawing.Point(8, 152)
      Me.opValue.Name = "opValue"
      Me.opValue.Size = New System.Drawing.Size(48, 16)
      Me.opValue.TabIndex = 10
      Me.opValue.Text = "50000"
      '
      'dpValue
      '
      Me.dpValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.dpValue.ForeColor = System.Drawing.Color.LightGreen
      Me.dpValue.Location = New System.Drawing.Point(8, 192)
      Me.dpValue.Name = "dpValue"
      Me.dpValue.Size = New System.Drawing.Size(48, 16)
      Me.dpValue.TabIndex = 12
      Me.dpValue.Text = "50000"
      '
      'mvValue
      '
      Me.mvValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.mvValue.ForeColor = System.Drawing.Color.LightGreen
      Me.mvValue.Location = New System.Drawing.Point(8, 232)
      Me.mvValue.Name = "mvValue"
      Me.mvValue.Size = New System.Drawing.Size(48, 16)
      Me.mvValue.TabIndex = 14
      Me.mvValue.Text = "50000"
      '
      'physicValue
      '
      Me.physicValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.physicValue.ForeColor = System.Drawing.Color.LightGreen
      Me.physicValue.Location = New System.Drawing.Point(112, 72)
      Me.physicValue.Name = "physicValue"
      Me.physicValue.Size = New System.Drawing.Size(48, 16)
      Me.physicValue.TabIndex = 16
      Me.physicValue.Text = "50000"
      '
      'psychoValue
      '
      Me.psychoValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.psychoValue.ForeColor = System.Drawing.Color.LightGreen
      Me.psychoValue.Location = New System.Drawing.Point(112, 112)
      Me.psychoValue.Name = "psychoValue"
      Me.psychoValue.Size = New System.Drawing.Size(48, 16)
      Me.psychoValue.TabIndex = 18
      Me.psychoValue.Text = "50000"
      '
      'strengthValue
      '
      Me.strengthValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.strengthValue.ForeColor = System.Drawing.Color.LightGreen
      Me.strengthValue.Location = New System.Drawing.Point(112, 152)
      Me.strengthValue.Name = "strengthValue"
      Me.strengthValue.Size = New System.Drawing.Size(48, 16)
      Me.strengthValue.TabIndex = 20
      Me.strengthValue.Text = "50000"
      '
      'quicknessValue
      '
      Me.quicknessValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.quicknessValue.ForeColor = System.Drawing.Color.LightGreen
      Me.quicknessValue.Location = New System.Drawing.Point(112, 192)
      Me.quicknessValue.Name = "quicknessValue"
      Me.quicknessValue.Size = New System.Drawing.Size(48, 16)
      Me.quicknessValue.TabIndex = 22
      Me.quicknessValue.Text = "50000"
      '
      'Label21
      '
      Me.Label21.BackColor = System.Drawing.Color.LightCoral
      Me.Label21.Location = New System.Drawing.Point(200, 48)
      Me.Label21.Name = "Label21"
      Me.Label21.Size = New System.Drawing.Size(1, 400)
      Me.Label21.TabIndex = 30
      '
      'Label22
      '
      Me.Label22.BackColor = System.Drawing.Color.LightCoral
      Me.Label22.Location = New System.Drawing.Point(8, 256)
      Me.Label22.Name = "Label22"
      Me.Label22.Size = New System.Drawing.Size(192, 1)
      Me.Label22.TabIndex = 23
      '
      'breakthroughValue
      '
      Me.breakthroughValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.breakthroughValue.ForeColor = System.Drawing.Color.LightGreen
      Me.breakthroughValue.Location = New System.Drawing.Point(8, 360)
      Me.breakthroughValue.Name = "breakthroughValue"
      Me.breakthroughValue.Size = New System.Drawing.Size(32, 16)
      Me.breakthroughValue.TabIndex = 29
      Me.breakthroughValue.Text = "500"
      '
      'fightsValue
      '
      Me.fightsValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.fightsValue.ForeColor = System.Drawing.Color.LightGreen
      Me.fightsValue.Location = New System.Drawing.Point(8, 320)
      Me.fightsValue.Name = "fightsValue"
      Me.fightsValue.Size = New System.Drawing.Size(184, 16)
      Me.fightsValue.TabIndex = 27
      Me.fightsValue.Text = "500 / 500"
      '
      'moneyValue
      '
      Me.moneyValue.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.moneyValue.ForeColor = System.Drawing.Color.LightGreen
      Me.moneyValue.Location = New System.Drawing.Point(8, 280)
      Me.moneyValue.Name = "moneyValue"
      Me.moneyValue.Size = New System.Drawing.Size(184, 16)
      Me.moneyValue.TabIndex = 25
      Me.moneyValue.Text = "500"
      '
      'Label26
      '
      Me.Label26.ForeColor = System.Drawing.Color.LightCoral
      Me.Label26.Location = New System.Drawing.Point(8, 344)
      Me.Label26.Name = "Label26"
      Me.Label26.Size = New System.Drawing.Size(80, 16)
      Me.Label26.TabIndex = 28
      Me.Label26.Text = "Breakthrough"
      '
      'Label27
      '
      Me.Label27.ForeColor = System.Drawing.Color.LightCoral
      Me.Label27.Location = New System.Drawing.Point(8, 304)
      Me.Label27.Name = "Label27"
      Me.Label27.Size = New System.Drawing.Size(72, 16)
      Me.Label27.TabIndex = 26
      Me.Label27.Text = "Win / Fight"
      '
      'Label28
      '
      Me.Label28.ForeColor = System.Drawing.Color.LightCoral
      Me.Label28.Location = New System.Drawing.Point(8, 264)
      Me.Label28.Name = "Label28"
      Me.Label28.Size = New System.Drawing.Size(40, 16)
      Me.Label28.TabIndex = 24
      Me.Label28.Text = "Money"
      '
      'guardName
      '
      Me.guardName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.guardName.ForeColor = System.Drawing.Color.LightGreen
      Me.guardName.Location = New System.Drawing.Point(208, 112)
      Me.guardName.Name = "guardName"
      Me.guardName.Size = New System.Drawing.Size(416, 16)
      Me.guardName.TabIndex = 34
      Me.guardName.Text = "500"
      '
      'weaponName
      '
      Me.weaponName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.weaponName.ForeColor = System.Drawing.Color.LightGreen
      Me.weaponName.Location = New System.Drawing.Point(208, 72)
      Me.weaponName.Name = "weaponName"
      Me.weaponName.Size = New System.Drawing.Size(416, 16)
      Me.weaponName.TabIndex = 32
      Me.weaponName.Text = "500"
      '
      'Label32
      '
      Me.Label32.ForeColor = System.Drawing.Color.LightCoral
      Me.Label32.Location = New System.Drawing.Point(208, 136)
      Me.Label32.Name = "Label32"
      Me.Label32.Size = New System.Drawing.Size(40, 16)
      Me.Label32.TabIndex = 35
      Me.Label32.Text = "Tools"
      '
      'Label33
      '
      Me.Label33.ForeColor = System.Drawing.Color.LightCoral
      Me.Label33.Location = New System.Drawing.Point(208, 96)
      Me.Label33.Name = "Label33"
      Me.Label33.Size = New System.Drawing.Size(40, 16)
      Me.Label33.TabIndex = 33
      Me.Label33.Text = "Guard"
      '
      'Label34
      '
      Me.Label34.ForeColor = System.Drawing.Color.LightCoral
      Me.Label34.Location = New System.Drawing.Point(208, 56)
      Me.Label34.Name = "Label34"
      Me.Label34.Size = New System.Drawing.Size(96, 16)
      Me.Label34.TabIndex = 31
      Me.Label34.Text = "Weapon (+added)"
      '
      'toolList
      '
      Me.toolList.BackColor = System.Drawing.Color.Black
      Me.toolList.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.toolList.ForeColor = System.Drawing.Color.LightGreen
      Me.toolList.ItemHeight = 16
      Me.toolList.Items.AddRange(New Object() {"あいうえお", "かきくけこ", "さしすせそ", "たちつてと", "なにぬねの", "はひふへほ", "まみむめも", "やゐゆゑよ"})
      Me.toolList.Location = New System.Drawing.Point(208, 160)
      Me.toolList.Name = "toolList"
      Me.toolList.Size = New System.Drawing.Size(144, 132)
      Me.toolList.TabIndex = 0
      '
      'currentAreaMap
      '
      Me.currentAreaMap.Location = New System.Drawing.Point(368, 160)
      Me.currentAreaMap.Name = "currentAreaMap"
      Me.currentAreaMap.Size = New System.Drawing.Size(256, 256)
      Me.currentAreaMap.TabIndex = 36
      Me.currentAreaMap.TabStop = False
      '
      'useToolButton
      '
      Me.useToolButton.BackColor = System.Drawing.SystemColors.Control
      Me.useToolButton.Location = New System.Drawing.Point(272, 304)
      Me.useToolButton.Name = "useToolButton"
      Me.useToolButton.Size = New System.Drawing.Size(72, 24)
      Me.useToolButton.TabIndex = 1
      Me.useToolButton.Text = "使う"
      '
      'Status
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
      Me.BackColor = System.Drawing.Color.Black
      Me.ClientSize = New System.Drawing.Size(634, 455)
      Me.Controls.Add(Me.useToolButton)
      Me.Controls.Add(Me.currentAreaMap)
      Me.Controls.Add(Me.toolList)
      Me.Controls.Add(Me.guardName)
      Me.Controls.Add(Me.weaponName)
      Me.Controls.Add(Me.Label32)
      Me.Controls.Add(Me.Label33)
      Me.Controls.Add(Me.Label34)
      Me.Controls.Add(Me.breakthroughValue)
      Me.Controls.Add(Me.fightsValue)
      Me.Controls.Add(Me.moneyValue)
      Me.Controls.Add(Me.Label26)
      Me.Controls.Add(Me.Label27)
      Me.Controls.Add(Me.Label28)
      Me.Controls.Add(Me.Label22)
      Me.Controls.Add(Me.Label21)
      Me.Controls.Add(Me.quicknessValue)
      Me.Controls.Add(Me.strengthValue)
      Me.Controls.Add(Me.psychoValue)
      Me.Controls.Add(Me.physicValue)
      Me.Controls.Add(Me.mvValue)
      Me.Controls.Add(Me.dpValue)
      Me.Controls.Add(Me.opValue)
      Me.Controls.Add(Me.tpValue)
      Me.Controls.Add(Me.lpValue)
      Me.Controls.Add(Me.Label11)
      Me.Controls.Add(Me.Label10)
      Me.Controls.Add(Me.Label9)
      Me.Controls.Add(Me.Label8)
      Me.Controls.Add(Me.Label7)
      Me.Controls.Add(Me.Label6)
      Me.Controls.Add(Me.Label5)
      Me.Controls.Add(Me.Label4)
      Me.Controls.Add(Me.Label3)
      Me.Controls.Add(Me.Label2)
      Me.Controls.Add(Me.playerName)
      Me.Controls.Add(Me.exitStatus)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      Me.MaximizeBox = False
      Me.Name = "Status"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "Status"
      Me.ResumeLayout(False)

   End Sub

#End Region

End Class
