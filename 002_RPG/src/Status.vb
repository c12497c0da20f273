' A status form that shows the current hero's stats, game record, equipment and tools, all read
' from Instances.Current when the form loads. The tool list mirrors Hero.Tools in order, so a
' selected index picks the matching item. Using a tool branches on its type: an LP healer is
' applied and then removed, a bomb only triggers a message, and a mapper builds a minimap bitmap.
' The minimap is kept in the map field, drawn scaled whenever the panel repaints, and disposed
' when the form closes.
Imports GameLib.Forms
Imports GameLib.DXUtil
Imports System.Drawing.Drawing2D

Partial Public Class Status
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Rebuilds the list in Hero.Tools order so that UseTool can map SelectedIndex straight back to
   ''' Tools(index); BeginUpdate/EndUpdate hold off redrawing until the list is rebuilt.
   ''' </summary>
   Private Sub RefreshToolList()
      With toolList
         .BeginUpdate()
         With .Items
            .Clear()
            For Each item As Item In Instances.Current.Hero.Tools
               .Add(item.Name)
            Next
         End With
         .EndUpdate()
      End With
   End Sub

   Private Sub Status_Load( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles MyBase.Load

      With Instances.Current
         With .Hero
            playerName.Text = .Name & "のプロパティ"

            lpValue.Text = String.Format("{0} / {1}", .LP, .MaxLP)
            tpValue.Text = String.Format("{0} / {1}", .TP, .MaxTP)

            opValue.Text = .OP.ToString()
            dpValue.Text = .DP.ToString()
            mvValue.Text = .MV.ToString()

            physicValue.Text = .PhysicalEnergy.ToString()
            psychoValue.Text = .PsychicEnergy.ToString()

            strengthValue.Text = .Strength.ToString()
            quicknessValue.Text = .Quickness.ToString()
         End With

         With .GameInfo
            moneyValue.Text = String.Format("{0}$", .Money)

            fightsValue.Text = String.Format("{0} / {1}", .Win, .Fight)
            breakthroughValue.Text = .Breakthrough.ToString()
         End With

         With .Hero
            If .Weapon IsNot Nothing Then
               With .Weapon
                  weaponName.Text = String.Format("{0} ({1} / {2})", _
                      .Name, .OP, .MaxOP)
               End With
            Else
               weaponName.Text = ""
            End If

            If .Guard IsNot Nothing Then
               guardName.Text = .Guard.Name
            Else
               guardName.Text = ""
            End If

            RefreshToolList()
         End With
      End With
   End Sub

   ''' <summary>
   ''' Does nothing when no entry is selected, which SelectedIndex reports as -1.
   ''' </summary>
   Private Sub UseTool()
      Dim index As Integer = toolList.SelectedIndex

      If index <> -1 Then
         Dim tool As Item = Instances.Current.Hero.Tools(index)

         If GetType(LPHealer).IsInstanceOfType(tool) Then
            With Instances.Current.Hero
               ' LP is raised by the healer's Recovery amount, and the label is then rewritten.
               .LP += DirectCast(tool, LPHealer).Recovery
               lpValue.Text = String.Format("{0}/{1}", .LP, .MaxLP)
            End With
            MessageBox.Show(Me, "LPがさも不自然に回復した！", "", _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' The used item is removed, and the list is rebuilt so that its indices stay aligned
            ' with Tools.
            Instances.Current.Hero.Tools.RemoveAt(index)
            RefreshToolList()

         ElseIf GetType(Bomb).IsInstanceOfType(tool) Then
            MessageBox.Show(Me, "それは戦闘中に使用するべきものです。", "", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)

         ElseIf GetType(Mapper).IsInstanceOfType(tool) Then
            Dim areaSize As Size = Instances.Current.CurrentArea.GetSize()
            ' The minimap is built only on the first Mapper use during this form's lifetime; later
            ' uses just repaint the cached bitmap, and the mapper is not removed.
            If map Is Nothing Then
               ' One pixel per chip: a 640×480 area with 32×32 chips gives a 20×15 bitmap.
               map = New Bitmap(areaSize.Width \ Area.ChipWidth, areaSize.Height \ Area.ChipHeight)
               With Graphics.FromImage(map)
                  .Clear(Color.Black)

                  For Each chip As Area.AreaData In Instances.Current.CurrentArea.GetData()
                     Dim bounds As Rectangle = chip.Bounds

                     bounds.X \= Area.ChipWidth
                     bounds.Y \= Area.ChipHeight

                     bounds.Width \= Area.ChipWidth
                     bounds.Height \= Area.ChipHeight

                     ' Chips numbered below 128 are drawn dark gray, and all others white.
                     If chip.ChipNumber < 128 Then
                        .FillRectangle(Brushes.DarkGray, bounds)
                     Else
                        .FillRectangle(Brushes.White, bounds)
                     End If
                  Next

                  For Each act As Actor In Instances.Current.CurrentArea.GetActors()
                     Dim bounds As Rectangle = act.Bounds

                     bounds.X \= Area.ChipWidth
                     bounds.Y \= Area.ChipHeight

                     bounds.Width \= Area.ChipWidth
                     bounds.Height \= Area.ChipHeight

                     ' Actor cells grow by one pixel on each side: bounds (64,96,32,32) with
                     ' 32-pixel chips become (2,3,1,1), then (1,2,3,3), centred on the actor's
                     ' cell.
                     bounds.X -= 1
                     bounds.Y -= 1

                     bounds.Width += 2
                     bounds.Height += 2

                     ' Other actors are drawn blue; the hero is drawn red only when this mapper
                     ' has IsPositioningHero set.
                     If Not TypeOf act Is Hero Then
                        .FillRectangle(Brushes.Blue, bounds)
                     Else
                        If DirectCast(tool, Mapper).IsPositioningHero Then
                           .FillRectangle(Brushes.Red, bounds)
                        End If
                     End If
                  Next

                  .Dispose()
               End With
            End If
            ' Refresh raises currentAreaMap_Paint, which draws the cached bitmap.
            currentAreaMap.Refresh()
         End If
      End If
   End Sub

   Private Sub useToolButton_Click( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles useToolButton.Click
      UseTool()
   End Sub

   Private Sub toolList_DoubleClick( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles toolList.DoubleClick
      UseTool()
   End Sub

   ''' <summary>
   ''' Stays Nothing until a Mapper is used, so Paint and Closed check it before touching it.
   ''' </summary>
   Private map As Bitmap = Nothing

   Private Sub Status_Closed( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles MyBase.Closed
      If map IsNot Nothing Then
         map.Dispose()
      End If
   End Sub

   Private Sub currentAreaMap_Paint( _
       ByVal sender As Object, _
       ByVal e As PaintEventArgs) _
       Handles currentAreaMap.Paint

      ' Taking the smaller ratio keeps the aspect ratio: a 200×100 panel with a 20×15 map gives
      ' min(10, 6.67) = 6.67, so the map is drawn 133×100.
      If map IsNot Nothing Then
         Dim scaleRate As Double = _
             Math.Min( _
                 currentAreaMap.Width / map.Width, _
                 currentAreaMap.Height / map.Height)
         ' The graphics state is saved here and restored after drawing, so the interpolation
         ' change affects only this draw.
         Dim currentState As Drawing2D.GraphicsState = e.Graphics.Save()

         ' Nearest-neighbour scaling keeps each chip pixel a sharp block instead of blurring it.
         e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

         e.Graphics.DrawImage( _
             map, _
             0, 0, _
             CInt(Fix(map.Width * scaleRate)), CInt(Fix(map.Height * scaleRate)))

         e.Graphics.Restore(currentState)
      End If
   End Sub

   Private Sub exitStatus_Click( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles exitStatus.Click
      Close()
   End Sub

End Class
