' Runs a shop window where the player either buys from a fixed list of goods or sells the tools
' the hero carries, switching modes with the buying check box. The buyingNow flag decides which
' list fills itemList, and GetCurrentItem maps the selected index back into that same list, so the
' list has to be rebuilt whenever the flag or the hero's tools change. RefreshItemList rebuilds
' the list and then calls RefreshInformation, which redraws the price, effect, technique and money
' labels for the selection. Buying and selling read and write the money and equipment held by
' Instances.Current.
Partial Public Class Shop

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' Only builds the designer controls, and items stays an empty array, so the public constructor
    ''' is the one that stocks the shop.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

#End Region

#Region " Members "

    '購入中フラグ。
    Private buyingNow As Boolean = True

    '商品たち。
    Private items() As Item = New Item() {}

#End Region

#Region " コンストラクタ "

    '店の名前と商品を指定してみます。
    Public Sub New(ByVal shopName As String, ByVal itemTags() As String)
        Me.New()

        'この店の名前を見せてやろう。有り難く思えこの野郎。
        Me.shopName.Text = shopName

        '――商品を追加する。
        ReDim items(itemTags.Length - 1)
        ' ReDim sizes items to the tag count; an empty itemTags gives ReDim items(-1), which
        ' leaves an empty array and an empty list.
        Dim i As Integer

        For i = 0 To items.Length - 1
            ' Each tag is resolved through Instances.Current.GetItem, and the tag order becomes
            ' the list order, which GetCurrentItem relies on when it indexes items.
            items(i) = Instances.Current.GetItem(itemTags(i))
        Next i
    End Sub

#End Region

#Region " メソッド "

    '売っているたたみたちの名前をリストに表示します。
    Private Sub RefreshItemList()
        itemList.BeginUpdate()
        ' After the clear and refill nothing is selected, so the RefreshInformation call at the
        ' end blanks the detail labels and only updates money.
        itemList.Items.Clear()

        Dim i As Item

        ' Sell mode lists only Hero.Tools; the equipped weapon and guard never appear here and can
        ' only be traded in while buying a replacement.
        If buyingNow = True Then
            Dim tool As Item
            For Each tool In items
                itemList.Items.Add(tool.Name)
            Next tool
        Else
            For Each i In Instances.Current.Hero.Tools
                itemList.Items.Add(i.Name)
            Next i
        End If

        itemList.EndUpdate()
        RefreshInformation()
    End Sub

    'アイテム売買方式が変更になった時に呼ばれます。
    Private Sub buying_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buying.CheckedChanged
        ' The flag is set before RefreshItemList in both branches because that method and
        ' GetCurrentItem read it.
        If buying.Checked = True Then
            buyingNow = True
            operation.Text = "このアイテムを買う"
            RefreshItemList()
        Else
            buyingNow = False
            operation.Text = "このアイテムを売る"
            RefreshItemList()
        End If
    End Sub

#Region " 関連処理 "

    '現在のアイテム
    Private Function GetCurrentItem() As Item
        ' SelectedIndex is -1 when nothing is selected, and Nothing makes every caller show blanks
        ' or do nothing.
        If itemList.SelectedIndex = -1 Then Return Nothing

        If buyingNow = True Then
            Return items(itemList.SelectedIndex)
        Else
            ' This index is valid only because the sell list was filled from Tools in the same
            ' order.
            Return Instances.Current.Hero.Tools(itemList.SelectedIndex)
        End If
    End Function

    '情報を最新の状態にする。
    Private Sub RefreshInformation()
        '情報一覧を新しく読み込む。
        Dim i As Item = GetCurrentItem()

        If Not i Is Nothing Then
            price.Text = String.Format("{0}$", i.Price)

            'アイテムを分けて、情報を表示する。
            If TypeOf i Is Weapon Then
                Dim w As Weapon = CType(i, Weapon)
                effect1.Text = String.Format("攻撃力＋{0}", w.OP)
                effect2.Text = String.Format("最大　＋{0}までパワーアップ", w.MaxOP)

                Dim t1 As WeaponTech = w.Tech1
                tech1Name.Text = t1.Name
                ' MulDP picks the wording: 100 shows only the attack percent, 0 says defense is
                ' ignored, and any other value shows both; for example MulDP 50 and MulOP 150
                ' gives "防御力50%、攻撃力150%".
                If t1.MulDP = 100 Then
                    tech1Effect.Text = String.Format("攻撃力{0}%", t1.MulOP)
                ElseIf Not t1.MulDP = 0 Then
                    tech1Effect.Text = String.Format("防御力{0}%、攻撃力{1}%", t1.MulDP, t1.MulOP)
                Else 'MulDP = 0
                    tech1Effect.Text = String.Format("防御力無視、攻撃力{0}%", t1.MulOP)
                End If

                Dim t2 As WeaponTech = w.Tech2
                tech2Name.Text = t2.Name
                If t2.MulDP = 100 Then
                    tech2Effect.Text = String.Format("攻撃力{0}%", t2.MulOP)
                ElseIf Not t2.MulDP = 0 Then
                    tech2Effect.Text = String.Format("防御力{0}%、攻撃力{1}%", t2.MulDP, t2.MulOP)
                Else  'MulDP = 0
                    tech2Effect.Text = String.Format("防御力無視、攻撃力{0}%", t2.MulOP)
                End If
            Else
                If TypeOf i Is Mapper Then
                    Dim m As Mapper = CType(i, Mapper)
                    If Not m.IsPositioningHero Then
                        effect1.Text = "現在のマップを表示する機器"
                    Else
                        effect1.Text = "自分の現在位置がわかる機器"
                    End If
                    effect2.Text = ""
                ElseIf TypeOf i Is LPHealer Then
                    Dim lpH As LPHealer = CType(i, LPHealer)
                    effect1.Text = String.Format("LPを{0}回復", lpH.Recovery)
                    effect2.Text = ""
                ElseIf TypeOf i Is Bomb Then
                    With CType(i, Bomb)
                        effect1.Text = String.Format("敵に{0}のダメージ", .Damage)
                        ' A zero or negative Accidentality leaves the second effect line empty.
                        If .Accidentality > 0 Then
                            effect2.Text = String.Format("自爆の可能性も{0}%あり。", .Accidentality)
                        Else
                            effect2.Text = ""
                        End If
                    End With
                ElseIf TypeOf i Is Guard Then
                    With CType(i, Guard)
                        effect1.Text = String.Format("防御力＋{0}", .DP)
                        effect2.Text = String.Format("敏捷性－{0}", .Weight)
                    End With
                End If

                tech1Name.Text = ""
                tech1Effect.Text = ""
                tech2Name.Text = ""
                tech2Effect.Text = ""
            End If

        Else
            price.Text = ""

            effect1.Text = ""
            effect2.Text = ""
            tech1Name.Text = ""
            tech1Effect.Text = ""
            tech2Name.Text = ""
            tech2Effect.Text = ""
        End If

        ' Money is redrawn whether or not an item is selected.
        money.Text = String.Format("{0}$", Instances.Current.GameInfo.Money)
    End Sub

    '選択している商品を変える。
    Private Sub itemList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemList.SelectedIndexChanged
        RefreshInformation()
    End Sub

    '店長からの一言
    Private Sub comment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comment.Click
        If buyingNow = True Then
            Dim i As Item = GetCurrentItem()
            If Not i Is Nothing Then MessageBox.Show(Me, i.Comment, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' In sell mode the same fixed message appears whatever is selected, even with no
            ' selection.
            MessageBox.Show(Me, "道具を売るときは、新規購入の半分の値段だ。", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    '選択中の商品について売買。
    Private Sub operation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles operation.Click
        Dim i As Item = GetCurrentItem()
        If i Is Nothing Then Exit Sub

        If buyingNow = True Then
            '購入を実行します。

            'お金を確認しよう。
            If MessageBox.Show(Me, i.Name & "を買いますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' org is a working balance of current money plus any trade-in value, written back
                ' to GameInfo.Money only when a purchase goes through.
                Dim org As Integer = Instances.Current.GameInfo.Money

                '装備を買う場合……古い装備を売る。
                If TypeOf i Is Weapon Then
                    If Not Instances.Current.Hero.Weapon Is Nothing Then
                        With Instances.Current.Hero.Weapon
                            Dim value As Integer = .Price
                            ' The trade-in value uses integer division throughout: Price 1000,
                            ' Forged 25 and Broken 3 give 1000 + 500 * 2 - 100 * 3 = 1700, and
                            ' then 1700 \ 10 = 170.
                            value += (.Price \ 2) * (.Forged \ 10)
                            value -= (.Price \ 10) * .Broken
                            value \= 10

                            If MessageBox.Show(Me, String.Format("現在装備している武器を{0}$で引き取りますが、よろしいですか。", value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                org += value
                            Else
                                ' Declining the trade-in cancels the whole purchase, not only the
                                ' trade-in.
                                Exit Sub
                            End If
                        End With
                    End If
                ElseIf TypeOf i Is Guard Then
                    If Not Instances.Current.Hero.Guard Is Nothing Then
                        With Instances.Current.Hero.Guard
                            Dim value As Integer = .Price
                            ' A guard trades in for a tenth of its price, so a price of 450 gives
                            ' 45.
                            value \= 10

                            If MessageBox.Show(Me, String.Format("現在装備している防具を{0}$で引き取りますが、よろしいですか。", value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                org += value
                            Else
                                Exit Sub
                            End If
                        End With
                    End If
                End If

                ' The test uses org with the trade-in included, so trading in old gear can cover a
                ' shortfall in money.
                If org >= i.Price Then
                    If TypeOf i Is Weapon Then
                        ' Weapons and guards are stored as Clone results, whereas tools at the Add
                        ' below are stored as the shop's own instance from items.
                        Instances.Current.Hero.Weapon = CType(i.Clone(), Weapon)
                        Instances.Current.GameInfo.Money = org - i.Price
                    ElseIf TypeOf i Is Guard Then
                        Instances.Current.Hero.Guard = CType(i.Clone(), Guard)
                        Instances.Current.GameInfo.Money = org - i.Price
                    ElseIf Instances.Current.Hero.Tools.Count < 8 Then
                        Instances.Current.Hero.Tools.Add(i)
                        Instances.Current.GameInfo.Money = org - i.Price
                    Else
                        MessageBox.Show(Me, "アイテムがいっぱいです。", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                    RefreshItemList()
                Else
                    MessageBox.Show(Me, "お金が足りません。", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Else
            '売却を実行します。
            If MessageBox.Show(Me, i.Name & "を売りますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' The selected index is used directly on Tools because the sell list mirrors it.
                Instances.Current.Hero.Tools.RemoveAt(itemList.SelectedIndex)
                ' A sale pays a tenth of the price with integer division, so a price of 95 gives
                ' 9.
                Instances.Current.GameInfo.Money += (i.Price \ 10)
                RefreshItemList()
            End If
        End If
    End Sub

    '店から出る
    Private Sub exitShop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitShop.Click
        Me.Close()
    End Sub

#End Region

#End Region

#Region " イベントハンドラ "

    ''' <summary>
    ''' The first fill happens on load and shows the shop's goods, since buyingNow starts as True.
    ''' </summary>
    Private Sub Shop_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshItemList()
    End Sub

#End Region

End Class
