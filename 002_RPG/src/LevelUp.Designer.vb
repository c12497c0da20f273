Partial Class LevelUp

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
   Private WithEvents message As System.Windows.Forms.Label
   Private WithEvents raisePhysic As System.Windows.Forms.Button
   Private WithEvents raisePsycho As System.Windows.Forms.Button
   Private WithEvents raiseStrength As System.Windows.Forms.Button
   Private WithEvents raiseQuickness As System.Windows.Forms.Button
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.message = New System.Windows.Forms.Label
      Me.raisePhysic = New System.Windows.Forms.Button
      Me.raisePsycho = New System.Windows.Forms.Button
      Me.raiseStrength = New System.Windows.Forms.Button
      Me.raiseQuickness = New System.Windows.Forms.Button
      Me.SuspendLayout()
      '
      'message
      '
      Me.message.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
      Me.message.ForeColor = System.Drawing.Color.Yellow
      Me.message.Location = New System.Drawing.Point(8, 8)
      Me.message.Name = "message"
      Me.message.Size = New System.Drawing.Size(272, 40)
      Me.message.TabIndex = 4
      Me.message.Text = "レベルアップ！" & vbCrLf & "伸ばす能力をひとつ選んでください。"
      '
      'raisePhysic
      '
      Me.raisePhysic.BackColor = System.Drawing.SystemColors.Control
      Me.raisePhysic.Location = New System.Drawing.Point(8, 56)
      Me.raisePhysic.Name = "raisePhysic"
      Me.raisePhysic.Size = New System.Drawing.Size(272, 32)
      Me.raisePhysic.TabIndex = 0
      '
      'raisePsycho
      '
      Me.raisePsycho.BackColor = System.Drawing.SystemColors.Control
      Me.raisePsycho.Location = New System.Drawing.Point(8, 96)
      Me.raisePsycho.Name = "raisePsycho"
      Me.raisePsycho.Size = New System.Drawing.Size(272, 32)
      Me.raisePsycho.TabIndex = 1
      '
      'raiseStrength
      '
      Me.raiseStrength.BackColor = System.Drawing.SystemColors.Control
      Me.raiseStrength.Location = New System.Drawing.Point(8, 136)
      Me.raiseStrength.Name = "raiseStrength"
      Me.raiseStrength.Size = New System.Drawing.Size(272, 32)
      Me.raiseStrength.TabIndex = 2
      '
      'raiseQuickness
      '
      Me.raiseQuickness.BackColor = System.Drawing.SystemColors.Control
      Me.raiseQuickness.Location = New System.Drawing.Point(8, 176)
      Me.raiseQuickness.Name = "raiseQuickness"
      Me.raiseQuickness.Size = New System.Drawing.Size(272, 32)
      Me.raiseQuickness.TabIndex = 3
      '
      'LevelUp
      '
      Me.BackColor = System.Drawing.Color.Black
      Me.ClientSize = New System.Drawing.Size(288, 240)
      Me.ControlBox = False
      Me.Controls.Add(Me.raiseQuickness)
      Me.Controls.Add(Me.raiseStrength)
      Me.Controls.Add(Me.raisePsycho)
      Me.Controls.Add(Me.raisePhysic)
      Me.Controls.Add(Me.message)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      Me.MaximizeBox = False
      Me.Name = "LevelUp"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "LevelUp"
      Me.ResumeLayout(False)

   End Sub

#End Region

End Class
