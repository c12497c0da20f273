Partial Public Class LevelUp
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Each button shows one of the hero's four values and the value that choosing it gives.
   ''' </summary>
   Private Sub LevelUp_Load( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles MyBase.Load
      With Instances.Current.Hero
         raisePhysic.Text = String.Format("PhysicalEnergy  {0} → {1}", .PhysicalEnergy, .PhysicalEnergy + 1)
         raisePsycho.Text = String.Format("PsychicEnergy  {0} → {1}", .PsychicEnergy, .PsychicEnergy + 1)
         raiseStrength.Text = String.Format("Strength  {0} → {1}", .Strength, .Strength + 1)
         raiseQuickness.Text = String.Format("Quickness  {0} → {1}", .Quickness, .Quickness + 1)
      End With
   End Sub

   ''' <summary>
   ''' Raises the chosen value by one point through the hero's setter, then closes the dialog.
   ''' </summary>
   Private Sub raise_Click( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles raisePhysic.Click, raisePsycho.Click, raiseStrength.Click, raiseQuickness.Click
      With Instances.Current.Hero
         If sender Is raisePhysic Then
            .PhysicalEnergy += 1
         ElseIf sender Is raisePsycho Then
            .PsychicEnergy += 1
         ElseIf sender Is raiseStrength Then
            .Strength += 1
         Else
            .Quickness += 1
         End If
      End With
      Close()
   End Sub

End Class
