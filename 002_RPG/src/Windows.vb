' Parses numbered script lines into Action objects and runs them one step at a time for an actor
' through ActionRunner. Action.Parse splits a line into a line number, a command name and
' parameters, keeping quoted strings whole. ActionRunner keeps its own copy of the actions and a
' register holding the current index, a step counter and a callback. Each DoAction call runs one
' action, or one tick of a step command, then advances or jumps the index. Interrupt saves the
' register and jumps to a handler set by an ON command, and RETURN restores it, so handlers nest
' like subroutine calls.
Option Strict On
Option Explicit On 

Imports System.Text.RegularExpressions

Public Class Action
	''' <summary>
	''' Script line number. GOTO, IF and ON ... GOSUB targets are matched against this value, not
	''' against the action's position in the list.
	''' </summary>
	Private _number As Integer = 0
	Private _commandName As String = ""
	Private _parameters() As String = Nothing

	' ** Constructors

	Public Sub New(ByVal number As Integer, ByVal commandName As String, ByVal parameters() As String)
		Me._number = number
		Me._commandName = commandName
		' Keeps its own array copy, so later changes to the caller's array do not alter this
		' action.
		Me._parameters = CType(parameters.Clone, String())
	End Sub

	' ** Properties

	Public ReadOnly Property Number() As Integer
		Get
			Return Me._number
		End Get
	End Property

	Public ReadOnly Property CommandName() As String
		Get
			Return Me._commandName
		End Get
	End Property

	Public ReadOnly Property ParamCount() As Integer
		Get
			Return Me._parameters.Length
		End Get
	End Property

	''' <summary>
	''' Default property, so action(i) reads parameter i. An index at or beyond ParamCount throws
	''' IndexOutOfRangeException.
	''' </summary>
	Default Public ReadOnly Property ParamValue(ByVal index As Integer) As String
		Get
			Return Me._parameters(index)
		End Get
	End Property

	' ** Methods

	Public Shared Function Parse(ByVal commandLine As String) As Action
		commandLine.Trim()

		Dim lineNumber As Integer = 0
		Dim name As String = ""
		Dim parameters() As String = Nothing

		' 行番号の処理
		Dim found As Match

		' The match is not anchored. The number is the first run of digits followed by a
		' whitespace character, and everything after that becomes the rest. For "10 ON ENTER GOSUB
		' 100" this gives 10 and "ON ENTER GOSUB 100". A line without such digits throws
		' FormatException.
		found = Regex.Match(commandLine, "(\d+)\s(.+)")
		If found.Success Then
			lineNumber = Integer.Parse(found.Groups(1).Value.Trim)
			commandLine = found.Groups(2).Value.Trim
		Else
			Throw New FormatException(String.Format("Syntax Error at [{0}]", commandLine))
		End If

		' コマンド名の処理
		found = Regex.Match(commandLine, "(\w+)\s(.+)")
		' The name is the word characters before the first whitespace. For example, "ON ENTER
		' GOSUB 100" yields the name "ON" and the rest "ENTER GOSUB 100".
		If found.Success Then
			name = found.Groups(1).Value.Trim
			commandLine = found.Groups(2).Value.Trim
		Else
			' With no whitespace after the name, the rest of the line is taken as the name,
			' and no parameters remain.
			name = commandLine
			commandLine = ""
		End If

		' パラメタの処理
		If commandLine <> "" Then
			' パラメタ中の複数スペースや文字列内のコンマを一時置換
			Dim literals As New System.Collections.ArrayList

			' Each quoted string is cut out and replaced by @n, where n indexes literals, so its
			' spaces and commas survive the splitting below. The appended space lets the
			' look-ahead at j + 1 read past a closing quote at the very end.
			Dim sb As New System.Text.StringBuilder(commandLine)
			sb.Append(" "c)
			Dim i As Integer
			Dim j As Integer
			i = 0
			While i < sb.Length
				If sb(i) = """"c Then
					For j = i + 1 To sb.Length - 1
						If sb(j) = """"c Then
							' A doubled quote is an escaped quote, so j skips its second half and
							' the scan goes on. For example, "a, ""b""" is stored as the literal
							' a, "b" and replaced by @0.
							If sb(j + 1) <> """"c Then
								Dim s As String = sb.ToString(i, j - i + 1)
								literals.Add(s.Substring(1, s.Length - 2).Replace("""""", """"))
								sb.Remove(i, j - i + 1)
								sb.Insert(i, String.Format("@{0}", literals.Count - 1))
								Exit For
							Else
								j = j + 1
							End If
						End If
					Next
				End If
				i += 1
			End While
			commandLine = sb.ToString()
			sb = Nothing

			' Outside quotes, commas separate parameters just as spaces do. Runs of whitespace
			' then collapse to one space, so each single space splits off one parameter.
			commandLine = Regex.Replace(commandLine, ",", " ")
			commandLine = Regex.Replace(commandLine, "\s+", " ")
			commandLine = commandLine.Trim
			parameters = commandLine.Split()

			For i = 0 To parameters.Length - 1
				parameters(i) = parameters(i).Trim
				' Each marker is swapped back for the unquoted literal text it indexes.
				If parameters(i).StartsWith("@") Then
					parameters(i) = CType(literals(Integer.Parse(parameters(i).Substring(1))), String)
				End If
			Next
		Else
			' With no parameters, ParamCount is 0 because the array is empty.
			parameters = New String() {}
		End If

		Return New Action(lineNumber, name, parameters)
	End Function

	''' <summary>
	''' Event kinds that an ON command can attach a handler to and that Interrupt dispatches.
	''' </summary>
	Public Enum Interrupting As Integer
		Enter
		Leave
		Contact
		Hit
	End Enum
End Class

Public NotInheritable Class ActionRunner
	''' <summary>
	''' Execution state. ActionIndex is the position in actions of the next action to run. Counter
	''' counts the ticks inside a step command. Callback runs when the handler's RETURN executes.
	''' </summary>
	Private Structure Register
		Private _actionIndex As Integer
		Private _counter As Integer
		Private _callback As System.Windows.Forms.MethodInvoker

		Public Property ActionIndex() As Integer
			Get
				Return Me._actionIndex
			End Get
			Set(ByVal value As Integer)
				Me._actionIndex = value
			End Set
		End Property

		Public Property Counter() As Integer
			Get
				Return Me._counter
			End Get
			Set(ByVal value As Integer)
				Me._counter = value
			End Set
		End Property

		Public Property Callback() As System.Windows.Forms.MethodInvoker
			Get
				Return Me._callback
			End Get
			Set(ByVal value As System.Windows.Forms.MethodInvoker)
				Me._callback = value
			End Set
		End Property
	End Structure

	' ** Variables

	Private CurrentState As Register
	''' <summary>
	''' Saved registers of interrupted code. Register is a structure, so Push stores a copy, and
	''' later changes to CurrentState leave the saved state intact.
	''' </summary>
	Private StateStack As New Stack
	''' <summary>
	''' Positions in actions of the handler for each Interrupting kind. A value of -1 means no
	''' handler is registered, and GetActionIndex also returns -1 for an unknown line number.
	''' </summary>
	Private HandlerOnEnter As Integer = -1
	Private HandlerOnLeave As Integer = -1
	Private HandlerOnContact As Integer = -1
	Private HandlerOnHit As Integer = -1

	' ** Owner Actor

	Private theActor As RPG.Actor = Nothing

	' ** Action Sets

	Private actions() As RPG.Action = Nothing

	' ** Constructors

	Public Sub New(ByVal theActor As Actor, ByVal actions() As Action)
		Me.theActor = theActor
		' CurrentState starts zeroed, so execution begins at the first action.
		Me.actions = CType(actions.Clone, Action())
	End Sub

	' ** Methods

	Public Function IsInterrupting() As Boolean
		' True while at least one handler call has not yet run its RETURN.
		If Me.StateStack.Count > 0 Then
			Return True
		Else
			Return False
		End If
	End Function

	Private Sub [Call](ByVal index As Integer, ByVal callback As System.Windows.Forms.MethodInvoker)
		' The caller's register is saved unchanged, so after RETURN it resumes at the same action
		' it was about to run. The handler starts with a zero step counter.
		Me.StateStack.Push(Me.CurrentState)
		Me.CurrentState.ActionIndex = index
		Me.CurrentState.Counter = 0
		Me.CurrentState.Callback = callback
	End Sub

	Private Sub [Return]()
		' Pop on an empty stack throws InvalidOperationException, so RETURN must run only inside a
		' handler entered through Interrupt.
		Me.CurrentState = CType(Me.StateStack.Pop, Register)
	End Sub

	Public Function Interrupt(ByVal whatOn As Action.Interrupting, ByVal callback As System.Windows.Forms.MethodInvoker) As Boolean
		' Returns False and changes nothing when no handler is registered for whatOn. Otherwise
		' the next DoAction call runs the handler's first action.
		Select Case whatOn
			Case Action.Interrupting.Enter
				If Me.HandlerOnEnter >= 0 Then
					Me.Call(Me.HandlerOnEnter, callback)
					Return True
				End If
			Case Action.Interrupting.Leave
				If Me.HandlerOnLeave >= 0 Then
					Me.Call(Me.HandlerOnLeave, callback)
					Return True
				End If
			Case Action.Interrupting.Contact
				If Me.HandlerOnContact >= 0 Then
					Me.Call(Me.HandlerOnContact, callback)
					Return True
				End If
			Case Action.Interrupting.Hit
				If Me.HandlerOnHit >= 0 Then
					Me.Call(Me.HandlerOnHit, callback)
					Return True
				End If
		End Select
		Return False
	End Function

	Private Function GetActionIndex(ByVal lineNumber As Integer) As Integer
		Dim i As Integer
		' Linear search by line number. The first match wins when numbers repeat, and -1 is
		' returned when none matches.
		For i = 0 To Me.actions.Length - 1
			If Me.actions(i).Number = lineNumber Then
				Return i
			End If
		Next
		Return -1
	End Function

	Public Function DoAction() As Boolean
		' Once the index reaches the end, nothing more runs and False is returned.
		If Me.CurrentState.ActionIndex = Me.actions.Length Then
			Return False
		End If

		Dim currentAction As Action = Me.actions(Me.CurrentState.ActionIndex)

#Region " Command Maches "
		' Command names are compared in upper case, so script case does not matter.
		Select Case currentAction.CommandName.ToUpper
#Region " MsgBox "
			Case "MSGBOX"
				' Blocks until the player closes the box.
				System.Windows.Forms.MessageBox.Show(Instances.Current.Form, currentAction.ParamValue(0), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Me.CurrentState.ActionIndex += 1
#End Region
#Region " ON xxxx GOSUB nnnn "
			Case "ON"
				' Form is ON event GOSUB line. The handler position is stored now and used only
				' when Interrupt is later called with the matching kind. Other words leave the
				' handlers unchanged, but the action still advances.
				Select Case currentAction.ParamValue(0).ToUpper
					Case "ENTER"
						Select Case currentAction.ParamValue(1).ToUpper
							Case "GOSUB"
								Me.HandlerOnEnter = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(2)))
						End Select
					Case "LEAVE"
						Select Case currentAction.ParamValue(1).ToUpper
							Case "GOSUB"
								Me.HandlerOnLeave = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(2)))
						End Select
					Case "CONTACT"
						Select Case currentAction.ParamValue(1).ToUpper
							Case "GOSUB"
								Me.HandlerOnContact = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(2)))
						End Select
					Case "HIT"
						Select Case currentAction.ParamValue(1).ToUpper
							Case "GOSUB"
								Me.HandlerOnHit = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(2)))
						End Select
				End Select
				Me.CurrentState.ActionIndex += 1
#End Region
#Region " GOTO nnnnn "
			Case "GOTO"
				' Jumps without advancing. The target line number is turned into a position by
				' GetActionIndex.
				Me.CurrentState.ActionIndex = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(0)))
#End Region
#Region " RETURN "
			Case "RETURN"
				' The callback runs before the pop, while the handler's register is still current.
				' Return then restores the interrupted register, so control goes back to the
				' caller's saved action.
				If Me.CurrentState.Callback IsNot Nothing Then
					Me.CurrentState.Callback.Invoke()
				End If
				Me.Return()
#End Region
#Region " IF ... "
			Case "IF"
				' Form is IF condition arg THEN line [ELSE line]. Parameter 2 must be THEN to jump
				' when the condition is true. An ELSE jump needs more than four parameters, with
				' ELSE as parameter 4. Every other case, including an unknown condition, falls
				' through to the next action.
				Select Case currentAction.ParamValue(0).ToUpper
					Case "DEFEATED"
						' Checks ids that FIGHTBOSS recorded through GameInfo.AddDefeated.
						If (Instances.Current.GameInfo.IsDefeated(currentAction.ParamValue(1))) Then
							Select Case currentAction.ParamValue(2).ToUpper
								Case "THEN"
									Me.CurrentState.ActionIndex = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(3)))
								Case Else
									Me.CurrentState.ActionIndex += 1
							End Select
						Else
							If currentAction.ParamCount > 4 Then
								Select Case currentAction.ParamValue(4).ToUpper
									Case "ELSE"
										Me.CurrentState.ActionIndex = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(5)))
									Case Else
										Me.CurrentState.ActionIndex += 1
								End Select
							Else
								Me.CurrentState.ActionIndex += 1
							End If
						End If
					Case "YESMSG"
						' A Yes answer counts as true.
						If System.Windows.Forms.MessageBox.Show(Instances.Current.Form, currentAction.ParamValue(1), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
							Select Case currentAction.ParamValue(2).ToUpper
								Case "THEN"
									Me.CurrentState.ActionIndex = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(3)))
								Case Else
									Me.CurrentState.ActionIndex += 1
							End Select
						Else
							If currentAction.ParamCount > 4 Then
								Select Case currentAction.ParamValue(4).ToUpper
									Case "ELSE"
										Me.CurrentState.ActionIndex = Me.GetActionIndex(Integer.Parse(currentAction.ParamValue(5)))
									Case Else
										Me.CurrentState.ActionIndex += 1
								End Select
							Else
								Me.CurrentState.ActionIndex += 1
							End If
						End If
					Case Else
						Me.CurrentState.ActionIndex += 1
				End Select
#End Region
#Region " Step... "
			Case "STEPRIGHT"
				' A step takes four calls. The first call checks the cell one chip width away, and
				' every call moves 8 pixels and advances the frame, so a completed step moves 32
				' pixels. Direction is set even when the step is blocked, so the actor still
				' turns.
				Me.theActor.Direction = Direction.Right
				If Me.CurrentState.Counter = 0 Then
					Dim rect As System.Drawing.Rectangle
					rect = Me.theActor.Bounds
					rect.Offset(Area.ChipWidth, 0)
					If Instances.Current.CurrentArea.Contains(rect) Then
						Dim other As RPG.Actor = Nothing
						' If the target lies outside the area or is not passable, the action is
						' skipped without moving. An actor reported through other gets a Hit
						' interrupt with no callback.
						If Instances.Current.CurrentArea.IsPassable(rect, other) Then
							Me.theActor.Frames += 1
							Me.theActor.Move(8, 0)
							Me.CurrentState.Counter += 1
							' Leaving the Select skips the index advance, so the same step
							' continues on the following calls.
							Exit Select
						Else
							If other IsNot Nothing Then
								other.Interrupt(Action.Interrupting.Hit, Nothing)
							End If
						End If
					End If
					Me.CurrentState.ActionIndex += 1
				ElseIf Me.CurrentState.Counter < 3 Then
					Me.theActor.Frames += 1
					Me.theActor.Move(8, 0)
					Me.CurrentState.Counter += 1
				Else
					' On the fourth tick the frame resets to 0 and the counter clears for the next
					' step command.
					Me.theActor.Frames = 0
					Me.theActor.Move(8, 0)
					Me.CurrentState.Counter = 0
					Me.CurrentState.ActionIndex += 1
				End If
			Case "STEPLEFT"
				' Mirrors STEPRIGHT to the left. STEPDOWN and STEPUP below repeat it on the
				' vertical axis using Area.ChipHeight.
				Me.theActor.Direction = Direction.Left
				If Me.CurrentState.Counter = 0 Then
					Dim rect As System.Drawing.Rectangle
					rect = Me.theActor.Bounds
					rect.Offset(-Area.ChipWidth, 0)
					If Instances.Current.CurrentArea.Contains(rect) Then
						Dim other As RPG.Actor = Nothing
						If Instances.Current.CurrentArea.IsPassable(rect, other) Then
							Me.theActor.Frames += 1
							Me.theActor.Move(-8, 0)
							Me.CurrentState.Counter += 1
							Exit Select
						Else
							If other IsNot Nothing Then
								other.Interrupt(Action.Interrupting.Hit, Nothing)
							End If
						End If
					End If
					Me.CurrentState.ActionIndex += 1
				ElseIf Me.CurrentState.Counter < 3 Then
					Me.theActor.Frames += 1
					Me.theActor.Move(-8, 0)
					Me.CurrentState.Counter += 1
				Else
					Me.theActor.Frames = 0
					Me.theActor.Move(-8, 0)
					Me.CurrentState.Counter = 0
					Me.CurrentState.ActionIndex += 1
				End If
			Case "STEPDOWN"
				Me.theActor.Direction = Direction.Down
				If Me.CurrentState.Counter = 0 Then
					Dim rect As System.Drawing.Rectangle
					rect = Me.theActor.Bounds
					rect.Offset(0, Area.ChipHeight)
					If Instances.Current.CurrentArea.Contains(rect) Then
						Dim other As RPG.Actor = Nothing
						If Instances.Current.CurrentArea.IsPassable(rect, other) Then
							Me.theActor.Frames += 1
							Me.theActor.Move(0, 8)
							Me.CurrentState.Counter += 1
							Exit Select
						Else
							If other IsNot Nothing Then
								other.Interrupt(Action.Interrupting.Hit, Nothing)
							End If
						End If
					End If
					Me.CurrentState.ActionIndex += 1
				ElseIf Me.CurrentState.Counter < 3 Then
					Me.theActor.Frames += 1
					Me.theActor.Move(0, 8)
					Me.CurrentState.Counter += 1
				Else
					Me.theActor.Frames = 0
					Me.theActor.Move(0, 8)
					Me.CurrentState.Counter = 0
					Me.CurrentState.ActionIndex += 1
				End If
			Case "STEPUP"
				Me.theActor.Direction = Direction.Up
				If Me.CurrentState.Counter = 0 Then
					Dim rect As System.Drawing.Rectangle
					rect = Me.theActor.Bounds
					rect.Offset(0, -Area.ChipHeight)
					If Instances.Current.CurrentArea.Contains(rect) Then
						Dim other As RPG.Actor = Nothing
						If Instances.Current.CurrentArea.IsPassable(rect, other) Then
							Me.theActor.Frames += 1
							Me.theActor.Move(0, -8)
							Me.CurrentState.Counter += 1
							Exit Select
						Else
							If other IsNot Nothing Then
								other.Interrupt(Action.Interrupting.Hit, Nothing)
							End If
						End If
					End If
					Me.CurrentState.ActionIndex += 1
				ElseIf Me.CurrentState.Counter < 3 Then
					Me.theActor.Frames += 1
					Me.theActor.Move(0, -8)
					Me.CurrentState.Counter += 1
				Else
					Me.theActor.Frames = 0
					Me.theActor.Move(0, -8)
					Me.CurrentState.Counter = 0
					Me.CurrentState.ActionIndex += 1
				End If
#End Region
#Region " DoInn "
			Case "DOINN"
				' ** ＤＯ ＩＮＮ

				With Instances.Current

					Dim cost As Integer
					' The price rises in steps of 100 with Win. Win 250 gives 250 \ 100 = 2, then
					' 2 * 100 + 100 = 300. Any Win from 0 to 99 gives 100.
					cost = (.GameInfo.Win \ 100) * 100 + 100

					' 宿屋利用確認
					If System.Windows.Forms.MessageBox.Show(.Form, String.Format("ここは宿屋です。一泊 {0}$ ですがお泊りになりますか？", cost), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
						' With too little money nothing is charged or restored. Otherwise LP and
						' TP are restored between FadeOut and FadeIn, with Wait(1000) in between.
						If .GameInfo.Money >= cost Then
							.GameInfo.Money -= cost

							.Renderer.FadeOut()

							.Hero.LP = .Hero.MaxLP
							.Hero.TP = .Hero.MaxTP

							.Wait(1000)

							.Renderer.FadeIn()
						Else
							System.Windows.Forms.MessageBox.Show(.Form, "お金が足りません。", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
						End If
					End If

					' The save offer comes whether or not the player stayed.
					If System.Windows.Forms.MessageBox.Show(.Form, "データをセーブしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
						If .SaveData Then
							System.Windows.Forms.MessageBox.Show(.Form, "セーブしました。", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Else
							System.Windows.Forms.MessageBox.Show(.Form, "何らかの理由でセーブできませんでした。", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
						End If
					End If

				End With

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " DoShop "
			Case "DOSHOP"
				Dim items As New System.Collections.ArrayList
				Dim i As Integer
				' Parameter 0 goes to Shop on its own, and parameters 1 onward form the item list.
				For i = 1 To currentAction.ParamCount - 1
					items.Add(currentAction.ParamValue(i))
				Next

				' The shop dialog is modal, so the runner waits here until it closes, then
				' disposes it and fades back in.
				Instances.Current.Renderer.FadeOut()
				With New RPG.Shop(currentAction.ParamValue(0), CType(items.ToArray(GetType(System.String)), String()))
					.ShowDialog(Instances.Current.Form)
					.Dispose()
				End With
				Instances.Current.Renderer.FadeIn()

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " DoForge "
			Case "DOFORGE"

				Dim heroWeapon As RPG.Weapon
				Dim matched As Boolean
				Dim i As Integer
				Dim value As Integer
				Dim message As String
				Dim repair As Boolean
				Dim forge As Boolean
				' ** ＤＯ ＦＯＲＧＥ

				If System.Windows.Forms.MessageBox.Show(Instances.Current.Form, "ここは鍛冶屋です。武器を鍛えますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

					' 武器を持っているか
					heroWeapon = Instances.Current.Hero.Weapon
					If heroWeapon IsNot Nothing Then

						' 武器が強化可能か
						matched = False
						' The weapon qualifies when its Tag equals any parameter of this action.
						For i = 0 To currentAction.ParamCount - 1
							If heroWeapon.Tag = currentAction.ParamValue(i) Then
								matched = True
								Exit For
							End If
						Next
						If matched Then
							If heroWeapon.OP < heroWeapon.MaxOP Then

								' 強化金額の算定
								repair = False
								forge = False
								message = ""
								value = 0
								' While Forged is below MaxOP - BaseOP, the cost is half the
								' price, plus Broken * Price \ 10 when Broken > 0. For example,
								' Price 300 and Broken 2 give 150 + 60 = 210. Once Forged reaches
								' that limit, only the Broken part is charged.
								If heroWeapon.Forged < (heroWeapon.MaxOP - heroWeapon.BaseOP) Then
									If heroWeapon.Broken > 0 Then
										repair = True
										forge = True
										message = "修復費用も含めて{0}$かかりますがよろしいですか？"
										value = (heroWeapon.Price \ 2) + ((heroWeapon.Broken * heroWeapon.Price) \ 10)
									Else
										repair = True
										forge = False
										message = "この武器を鍛えるのに{0}$かかりますがよろしいですか？"
										value = heroWeapon.Price \ 2
									End If
								Else
									repair = False
									forge = True
									message = "この武器の修復には{0}$かかりますがよろしいですか？"
									value = (heroWeapon.Broken * heroWeapon.Price) \ 10
								End If

								' 強化料金の確認
								If System.Windows.Forms.MessageBox.Show(Instances.Current.Form, String.Format(message, value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
									If Instances.Current.GameInfo.Money >= value Then

										' Payment clears Broken. It adds 10 to Forged only in the
										' two branches where Forged was below the limit.
										heroWeapon.Broken = 0
										If repair Then
											heroWeapon.Forged += 10
										End If

										Instances.Current.GameInfo.Money -= value
										System.Windows.Forms.MessageBox.Show(Instances.Current.Form, "作業が完了しました。", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

									Else
										System.Windows.Forms.MessageBox.Show(Instances.Current.Form, "お金が足りません。", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
									End If
								End If

							Else
								System.Windows.Forms.MessageBox.Show(Instances.Current.Form, "この武器はこれ以上強化できませんし、今のところ修復の必要もありません。", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
						Else
							System.Windows.Forms.MessageBox.Show(Instances.Current.Form, "すみませんが、貴方の武器は未知の金属で作られているようです。", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						End If
					Else
						System.Windows.Forms.MessageBox.Show(Instances.Current.Form, "武器を装備していません。", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
					End If
				End If

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " DownDungeon "
			Case "DOWNDUNGEON"
				Dim areaNumber As Integer

				areaNumber = Integer.Parse(currentAction.ParamValue(0))

				' ゲーム進行状況の更新
				With Instances.Current
					' Breakthrough only rises. With Breakthrough 3, area 5 makes it 4, while area
					' 2 leaves it at 3.
					.GameInfo.Breakthrough = Math.Max(.GameInfo.Breakthrough, areaNumber - 1)
				End With

				' エリア変更
				Instances.Current.ChangeArea(areaNumber, True)

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " UpDungeon "
			Case "UPDUNGEON"
				' エリア変更

				Instances.Current.ChangeArea(Integer.Parse(currentAction.ParamValue(0)), False)

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " MoveArea "
			Case "MOVEAREA"

				Dim areaName As String
				Dim x, y As Integer
				' エリア変更
				areaName = currentAction.ParamValue(0)
				x = Integer.Parse(currentAction.ParamValue(1))
				y = Integer.Parse(currentAction.ParamValue(2))

				' MOVEAREA name x y switches to the named area at the point (x, y).
				Instances.Current.ChangeArea(areaName, New System.Drawing.Point(x, y))

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " FightBoss "
			Case "FIGHTBOSS"
				Dim bossID As String

				bossID = currentAction.ParamValue(0)
				' The boss is recorded only when DoFight returns True, and IF DEFEATED later reads
				' that record.
				If Instances.Current.DoFight(bossID) Then
					Instances.Current.GameInfo.AddDefeated(bossID)
				End If

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " HealAll "
			Case "HEALALL"

				With Instances.Current
					' Restores LP and TP to their maxima at no cost.
					.Renderer.FlashScreen()
					.Hero.LP = .Hero.MaxLP
					.Hero.TP = .Hero.MaxTP
					System.Windows.Forms.MessageBox.Show(.Form, .Hero.Name + "のＬＰとＴＰが、不可解な力によって完全に回復した！", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				End With

				Me.CurrentState.ActionIndex += 1
#End Region
#Region " GOENDING "
			Case "GOENDING"

				With Instances.Current
					' Audio stops before the ending renders and the game exits. The index is still
					' advanced afterwards.
					.Audio.Stop()

					.Renderer.RenderEnding()
					.ExitGame()
				End With

				Me.CurrentState.ActionIndex += 1
#End Region
		End Select
#End Region

		' True while another action remains, so a caller can keep calling DoAction until it
		' returns False.
		If Me.CurrentState.ActionIndex < Me.actions.Length Then
			Return True
		Else
			Return False
		End If
	End Function
End Class
