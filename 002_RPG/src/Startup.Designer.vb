Partial Class Startup
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private WithEvents newGame As System.Windows.Forms.Button
    Private WithEvents paintingTimer As System.Windows.Forms.Timer
    Private WithEvents loadData As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.newGame = New System.Windows.Forms.Button()
        Me.paintingTimer = New System.Windows.Forms.Timer(Me.components)
        Me.loadData = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'newGame
        '
        Me.newGame.Location = New System.Drawing.Point(8, 264)
        Me.newGame.Name = "newGame"
        Me.newGame.Size = New System.Drawing.Size(120, 40)
        Me.newGame.TabIndex = 0
        Me.newGame.Text = "New Game"
        '
        'paintingTimer
        '
        Me.paintingTimer.Enabled = True
        Me.paintingTimer.Interval = 10000
        '
        'loadData
        '
        Me.loadData.Location = New System.Drawing.Point(136, 264)
        Me.loadData.Name = "loadData"
        Me.loadData.Size = New System.Drawing.Size(120, 40)
        Me.loadData.TabIndex = 1
        Me.loadData.Text = "Load Data"
        '
        'Startup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(266, 311)
        Me.Controls.Add(Me.loadData)
        Me.Controls.Add(Me.newGame)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Startup"
        Me.Text = "Startup"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
