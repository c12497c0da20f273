Partial Public Class Shop
    Inherits System.Windows.Forms.Form

    'フォームが生成するコンポーネント一覧をクリーンアップするために、Dispose() はオーバーライドされました。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタは使用しないでください。
    Private WithEvents itemList As System.Windows.Forms.ListBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents shopName As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents price As System.Windows.Forms.Label
    Private WithEvents effect1 As System.Windows.Forms.Label
    Private WithEvents effect2 As System.Windows.Forms.Label
    Private WithEvents tech1Name As System.Windows.Forms.Label
    Private WithEvents tech1Effect As System.Windows.Forms.Label
    Private WithEvents tech2Name As System.Windows.Forms.Label
    Private WithEvents tech2Effect As System.Windows.Forms.Label
    Private WithEvents comment As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents buying As System.Windows.Forms.RadioButton
    Private WithEvents selling As System.Windows.Forms.RadioButton
    Private WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents money As System.Windows.Forms.Label
    Private WithEvents exitShop As System.Windows.Forms.Button
    Private WithEvents operation As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.itemList = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.shopName = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.label5 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.label7 = New System.Windows.Forms.Label
        Me.label8 = New System.Windows.Forms.Label
        Me.price = New System.Windows.Forms.Label
        Me.effect1 = New System.Windows.Forms.Label
        Me.effect2 = New System.Windows.Forms.Label
        Me.tech1Name = New System.Windows.Forms.Label
        Me.tech1Effect = New System.Windows.Forms.Label
        Me.tech2Name = New System.Windows.Forms.Label
        Me.tech2Effect = New System.Windows.Forms.Label
        Me.operation = New System.Windows.Forms.Button
        Me.comment = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.selling = New System.Windows.Forms.RadioButton
        Me.buying = New System.Windows.Forms.RadioButton
        Me.label9 = New System.Windows.Forms.Label
        Me.money = New System.Windows.Forms.Label
        Me.exitShop = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'itemList
        '
        Me.itemList.BackColor = System.Drawing.Color.Black
        Me.itemList.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.itemList.ForeColor = System.Drawing.Color.LightGreen
        Me.itemList.ItemHeight = 16
        Me.itemList.Location = New System.Drawing.Point(8, 80)
        Me.itemList.Name = "itemList"
        Me.itemList.Size = New System.Drawing.Size(128, 276)
        Me.itemList.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.Color.LightCoral
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "商品一覧"
        '
        'shopName
        '
        Me.shopName.BackColor = System.Drawing.Color.Black
        Me.shopName.Font = New System.Drawing.Font("MS UI Gothic", 24.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.shopName.ForeColor = System.Drawing.Color.Yellow
        Me.shopName.Location = New System.Drawing.Point(8, 8)
        Me.shopName.Name = "shopName"
        Me.shopName.Size = New System.Drawing.Size(616, 40)
        Me.shopName.TabIndex = 5
        Me.shopName.Text = "ShopNameIsHere"
        '
        'label1
        '
        Me.label1.ForeColor = System.Drawing.Color.LightCoral
        Me.label1.Location = New System.Drawing.Point(144, 56)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(32, 16)
        Me.label1.TabIndex = 8
        Me.label1.Text = "値段"
        '
        'label3
        '
        Me.label3.ForeColor = System.Drawing.Color.LightCoral
        Me.label3.Location = New System.Drawing.Point(144, 96)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(40, 16)
        Me.label3.TabIndex = 10
        Me.label3.Text = "効果１"
        '
        'label4
        '
        Me.label4.ForeColor = System.Drawing.Color.LightCoral
        Me.label4.Location = New System.Drawing.Point(144, 144)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(40, 16)
        Me.label4.TabIndex = 12
        Me.label4.Text = "効果２"
        '
        'label5
        '
        Me.label5.ForeColor = System.Drawing.Color.LightCoral
        Me.label5.Location = New System.Drawing.Point(144, 192)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(88, 16)
        Me.label5.TabIndex = 14
        Me.label5.Text = "必殺技１の名称"
        '
        'label6
        '
        Me.label6.ForeColor = System.Drawing.Color.LightCoral
        Me.label6.Location = New System.Drawing.Point(192, 240)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(32, 16)
        Me.label6.TabIndex = 16
        Me.label6.Text = "効果"
        '
        'label7
        '
        Me.label7.ForeColor = System.Drawing.Color.LightCoral
        Me.label7.Location = New System.Drawing.Point(144, 288)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(88, 16)
        Me.label7.TabIndex = 18
        Me.label7.Text = "必殺技２の名称"
        '
        'label8
        '
        Me.label8.ForeColor = System.Drawing.Color.LightCoral
        Me.label8.Location = New System.Drawing.Point(192, 336)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(32, 16)
        Me.label8.TabIndex = 20
        Me.label8.Text = "効果"
        '
        'price
        '
        Me.price.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.price.ForeColor = System.Drawing.Color.LightGreen
        Me.price.Location = New System.Drawing.Point(144, 72)
        Me.price.Name = "price"
        Me.price.Size = New System.Drawing.Size(480, 16)
        Me.price.TabIndex = 9
        Me.price.Text = "1000000$"
        '
        'effect1
        '
        Me.effect1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.effect1.ForeColor = System.Drawing.Color.LightGreen
        Me.effect1.Location = New System.Drawing.Point(144, 112)
        Me.effect1.Name = "effect1"
        Me.effect1.Size = New System.Drawing.Size(480, 16)
        Me.effect1.TabIndex = 11
        Me.effect1.Text = "効果１の記述"
        '
        'effect2
        '
        Me.effect2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.effect2.ForeColor = System.Drawing.Color.LightGreen
        Me.effect2.Location = New System.Drawing.Point(144, 160)
        Me.effect2.Name = "effect2"
        Me.effect2.Size = New System.Drawing.Size(480, 16)
        Me.effect2.TabIndex = 13
        Me.effect2.Text = "効果２の記述"
        '
        'tech1Name
        '
        Me.tech1Name.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tech1Name.ForeColor = System.Drawing.Color.LightGreen
        Me.tech1Name.Location = New System.Drawing.Point(144, 208)
        Me.tech1Name.Name = "tech1Name"
        Me.tech1Name.Size = New System.Drawing.Size(480, 16)
        Me.tech1Name.TabIndex = 15
        Me.tech1Name.Text = "Tech1の名前"
        '
        'tech1Effect
        '
        Me.tech1Effect.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tech1Effect.ForeColor = System.Drawing.Color.LightGreen
        Me.tech1Effect.Location = New System.Drawing.Point(192, 256)
        Me.tech1Effect.Name = "tech1Effect"
        Me.tech1Effect.Size = New System.Drawing.Size(432, 16)
        Me.tech1Effect.TabIndex = 17
        Me.tech1Effect.Text = "Tech効果１の記述"
        '
        'tech2Name
        '
        Me.tech2Name.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tech2Name.ForeColor = System.Drawing.Color.LightGreen
        Me.tech2Name.Location = New System.Drawing.Point(144, 304)
        Me.tech2Name.Name = "tech2Name"
        Me.tech2Name.Size = New System.Drawing.Size(480, 16)
        Me.tech2Name.TabIndex = 19
        Me.tech2Name.Text = "Tech2の名前"
        '
        'tech2Effect
        '
        Me.tech2Effect.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tech2Effect.ForeColor = System.Drawing.Color.LightGreen
        Me.tech2Effect.Location = New System.Drawing.Point(192, 352)
        Me.tech2Effect.Name = "tech2Effect"
        Me.tech2Effect.Size = New System.Drawing.Size(432, 16)
        Me.tech2Effect.TabIndex = 21
        Me.tech2Effect.Text = "Tech効果２の記述"
        '
        'operation
        '
        Me.operation.BackColor = System.Drawing.SystemColors.Control
        Me.operation.Location = New System.Drawing.Point(16, 376)
        Me.operation.Name = "operation"
        Me.operation.Size = New System.Drawing.Size(112, 32)
        Me.operation.TabIndex = 1
        Me.operation.Text = "このアイテムを買う"
        '
        'comment
        '
        Me.comment.BackColor = System.Drawing.SystemColors.Control
        Me.comment.Location = New System.Drawing.Point(16, 416)
        Me.comment.Name = "comment"
        Me.comment.Size = New System.Drawing.Size(112, 32)
        Me.comment.TabIndex = 2
        Me.comment.Text = "店長からの助言"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.selling)
        Me.Panel1.Controls.Add(Me.buying)
        Me.Panel1.Location = New System.Drawing.Point(136, 384)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(144, 56)
        Me.Panel1.TabIndex = 3
        '
        'selling
        '
        Me.selling.ForeColor = System.Drawing.Color.Yellow
        Me.selling.Location = New System.Drawing.Point(8, 32)
        Me.selling.Name = "selling"
        Me.selling.Size = New System.Drawing.Size(128, 16)
        Me.selling.TabIndex = 1
        Me.selling.Text = "アイテムを売却する。"
        '
        'buying
        '
        Me.buying.Checked = True
        Me.buying.ForeColor = System.Drawing.Color.Yellow
        Me.buying.Location = New System.Drawing.Point(8, 8)
        Me.buying.Name = "buying"
        Me.buying.Size = New System.Drawing.Size(128, 16)
        Me.buying.TabIndex = 0
        Me.buying.TabStop = True
        Me.buying.Text = "アイテムを購入する。"
        '
        'label9
        '
        Me.label9.ForeColor = System.Drawing.Color.LightCoral
        Me.label9.Location = New System.Drawing.Point(280, 392)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(80, 16)
        Me.label9.TabIndex = 22
        Me.label9.Text = "現在の所持金"
        '
        'money
        '
        Me.money.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.money.ForeColor = System.Drawing.Color.LightGreen
        Me.money.Location = New System.Drawing.Point(360, 392)
        Me.money.Name = "money"
        Me.money.Size = New System.Drawing.Size(256, 16)
        Me.money.TabIndex = 23
        Me.money.Text = "1000000$"
        '
        'exitShop
        '
        Me.exitShop.BackColor = System.Drawing.SystemColors.Control
        Me.exitShop.Location = New System.Drawing.Point(280, 416)
        Me.exitShop.Name = "exitShop"
        Me.exitShop.Size = New System.Drawing.Size(112, 32)
        Me.exitShop.TabIndex = 4
        Me.exitShop.Text = "店から出る"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.LightCoral
        Me.Label10.Location = New System.Drawing.Point(8, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(616, 1)
        Me.Label10.TabIndex = 6
        '
        'Shop
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(634, 455)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.exitShop)
        Me.Controls.Add(Me.money)
        Me.Controls.Add(Me.label9)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.comment)
        Me.Controls.Add(Me.operation)
        Me.Controls.Add(Me.tech2Effect)
        Me.Controls.Add(Me.tech2Name)
        Me.Controls.Add(Me.tech1Effect)
        Me.Controls.Add(Me.tech1Name)
        Me.Controls.Add(Me.effect2)
        Me.Controls.Add(Me.effect1)
        Me.Controls.Add(Me.price)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.itemList)
        Me.Controls.Add(Me.shopName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Shop"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Shop"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
