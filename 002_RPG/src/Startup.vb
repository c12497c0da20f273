' Startup window offering a new game or loading saved data, with an animated doodle behind its
' buttons. Either button hides the form, passes False (new game) or True (load) to Instances.Fire,
' and shows the form again once that call returns. A shared 256 by 256 bitmap is redrawn on Load
' and on each timer tick, copied onto the form by Paint, and disposed on Closed.
Option Strict On
Imports System.Drawing

Public Class Startup
    Inherits System.Windows.Forms.Form

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub 'New
#End Region

#Region " Entry Point "
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Startup)
    End Sub
#End Region

    'Form Events
#Region " newGame_Click() "
    Private Sub newGame_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newGame.Click
        Me.Hide()
        Instances.Fire(False)
        Me.Show()
    End Sub
#End Region
#Region " loadData_Click() "
    Private Sub loadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loadData.Click
        Me.Hide()
        Instances.Fire(True)
        Me.Show()
    End Sub
#End Region

    ''' <summary>
    ''' Created on the first redraw and reused by every later one; released when the form closes.
    ''' </summary>
    Private backGround As Bitmap = Nothing
    'Painting
#Region " PaintBackground() "
    Private Sub PaintBackground()
        If backGround Is Nothing Then
            backGround = New Bitmap(256, 256)
        End If
        Dim doodleStart As Point
        With Graphics.FromImage(backGround)
            .Clear(Color.White)
            Dim doodleEnd As Point
            'Pick a random point
            Dim rand As New Random()
            doodleStart = New Point( _
                rand.Next(0, 256), _
                rand.Next(0, 256) _
            )
            doodleEnd = New Point(doodleStart.X, rand.Next(0, 256))
            'Draw our doodle
            Dim pen As Pen
            Dim horz As Boolean = True
            pen = New Pen(Color.Black, 3)
            ' Draws one segment per minute of the current hour, so at 12:05 five segments run
            ' vertical, horizontal, vertical, horizontal, vertical; at minute zero the bitmap
            ' stays blank white.
            For i As Integer = 0 To System.DateTime.Now.Minute - 1
                .DrawLine(pen, doodleStart, doodleEnd)
                doodleStart = doodleEnd
                horz = Not (horz)
                ' Each new end keeps one coordinate of its start, so every segment is axis-aligned
                ' and joins the one before.
                If (horz) Then doodleEnd = New Point(doodleStart.X, rand.Next(0, 256)) Else doodleEnd = New Point(rand.Next(0, 256), doodleStart.Y)
            Next
            pen.Dispose()
            ' Disposes the Graphics only; the bitmap stays for Paint.
            .Dispose()
        End With
    End Sub
#End Region
#Region " Startup_Paint() "
    Private Sub Startup_Paint( _
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs _
        ) Handles MyBase.Paint
        With e.Graphics
            ' Clearing first leaves the form white outside the bitmap's 256 by 256 area.
            .Clear(Color.White)
            .DrawImage(backGround, 0, 0)
        End With
    End Sub
#End Region
#Region " paintingTimer_Tick() "
    Private Sub paintingTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles paintingTimer.Tick
        PaintBackground()
        ' Refresh repaints at once, so the new doodle appears on this tick.
        Me.Refresh()
    End Sub
#End Region
#Region " Startup_Load() "
    Private Sub Startup_Load( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs _
        ) Handles MyBase.Load
        PaintBackground()
    End Sub
#End Region
#Region " Startup_Closed() "
    Private Sub Startup_Closed( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs _
        ) Handles MyBase.Closed
        If Not backGround Is Nothing Then
            backGround.Dispose()
        End If
    End Sub
#End Region

End Class
