''' <summary>
''' アクターの移動を知らせるイベントの引数を表します。
''' </summary>
Public NotInheritable Class ActorMovedEventArgs
	Inherits EventArgs

	''' <summary>
	''' Both bounds start as Rectangle.Empty and are set only by the public constructor. The class
	''' has no setters, so every handler sees the rectangles the raiser passed.
	''' </summary>
	Private _previousBounds As Rectangle = Rectangle.Empty
	Private _currentBounds As Rectangle = Rectangle.Empty

	' ** Constructors

	Private Sub New()
		' Private, so an instance can only be built with both rectangles supplied.
		MyBase.New()
	End Sub

	''' <summary>
	''' アクター移動イベントの引数を初期化します。
	''' </summary>
	''' <param name="previousBounds">移動前の矩形座標</param>
	''' <param name="currentBounds">移動後の矩形座標</param>
	Public Sub New(ByVal previousBounds As Rectangle, ByVal currentBounds As Rectangle)
		MyBase.New()

		Me._previousBounds = previousBounds
		Me._currentBounds = currentBounds
	End Sub

	' ** Properties

	''' <summary>
	''' 移動前のアクターの矩形座標を取得します。
	''' </summary>
	Public ReadOnly Property PreviousBounds() As Rectangle
		Get
			Return Me._previousBounds
		End Get
	End Property

	''' <summary>
	''' 現在のアクターの矩形座標を取得します。
	''' </summary>
	Public ReadOnly Property CurrentBounds() As Rectangle
		Get
			Return Me._currentBounds
		End Get
	End Property
End Class
