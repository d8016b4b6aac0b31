''' <summary>
''' Tool window shown during a session: it holds the radius value and the fillet/chamfer toggle,
''' writes them straight into RadiusPlugin's shared fields, and closing it ends the click loop.
''' </summary>
Public Class RadiusPluginMain


    ''' <summary>
    ''' Each change updates radius and invert_radius at once, so the very next click uses the new
    ''' value.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        test_value()
    End Sub

    ''' <summary>
    ''' Setting quit and cancelling the edit mode stop ClicAPoint's loop when the user closes the
    ''' window; the value is kept for the next launch.
    ''' </summary>
    Private Sub RadiusPluginMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        RadiusPlugin.quit = True
        RadiusPlugin.em.ReturnCancel()
        RadiusPlugin.last_radius = NumericUpDown1.Value

    End Sub

    Private Sub RadiusPluginMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        NumericUpDown1.Value = RadiusPlugin.last_radius
        If RadiusPlugin.rad_chamf = True Then
            Button_chamfer.BackgroundImage = My.Resources.chamf
            Button_radius.BackgroundImage = My.Resources.radius_on
        Else
            Button_chamfer.BackgroundImage = My.Resources.chamf_on
            Button_radius.BackgroundImage = My.Resources.radius

        End If
        test_value()
    End Sub

    Private Sub Button_radius_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_radius.Click
        Button_chamfer.BackgroundImage = My.Resources.chamf
        Button_radius.BackgroundImage = My.Resources.radius_on
        RadiusPlugin.rad_chamf = True
    End Sub

    Private Sub Button_chamfer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_chamfer.Click
        Button_chamfer.BackgroundImage = My.Resources.chamf_on
        Button_radius.BackgroundImage = My.Resources.radius
        RadiusPlugin.rad_chamf = False
    End Sub

    ''' <summary>
    ''' A zero radius is replaced by 0.001. Assigning the control raises ValueChanged again, and
    ''' that nested call sets the radius and clears invert_radius. A negative value gives the
    ''' absolute radius with inversion: -2 gives radius 2 and makes ReplacePoly negate the arc's
    ''' bulge.
    ''' </summary>
    Private Sub test_value()
        If NumericUpDown1.Value = 0 Then
            NumericUpDown1.Value = 0.001
            RadiusPlugin.radius = 0.001
            Exit Sub
        End If

        If NumericUpDown1.Value < 0 Then
            RadiusPlugin.radius = Math.Abs(NumericUpDown1.Value)
            RadiusPlugin.invert_radius = True


        Else
            RadiusPlugin.radius = NumericUpDown1.Value
            RadiusPlugin.invert_radius = False
        End If


    End Sub


End Class
