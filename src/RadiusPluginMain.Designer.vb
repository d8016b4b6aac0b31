<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RadiusPluginMain
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Button_chamfer = New System.Windows.Forms.Button
        Me.Button_radius = New System.Windows.Forms.Button
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.DecimalPlaces = 3
        Me.NumericUpDown1.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NumericUpDown1.Location = New System.Drawing.Point(3, 4)
        Me.NumericUpDown1.Margin = New System.Windows.Forms.Padding(4)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {10000, 0, 0, -2147483648})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(81, 25)
        Me.NumericUpDown1.TabIndex = 0
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Button_chamfer
        '
        Me.Button_chamfer.BackgroundImage = My.Resources.Resources.chamf
        Me.Button_chamfer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_chamfer.Location = New System.Drawing.Point(132, 2)
        Me.Button_chamfer.Name = "Button_chamfer"
        Me.Button_chamfer.Size = New System.Drawing.Size(24, 24)
        Me.Button_chamfer.TabIndex = 2
        Me.Button_chamfer.UseVisualStyleBackColor = True
        '
        'Button_radius
        '
        Me.Button_radius.BackgroundImage = My.Resources.Resources.radius_on
        Me.Button_radius.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_radius.Location = New System.Drawing.Point(103, 2)
        Me.Button_radius.Name = "Button_radius"
        Me.Button_radius.Size = New System.Drawing.Size(24, 24)
        Me.Button_radius.TabIndex = 1
        Me.Button_radius.UseVisualStyleBackColor = True
        '
        'RadiusPluginMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(161, 38)
        Me.Controls.Add(Me.Button_chamfer)
        Me.Controls.Add(Me.Button_radius)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(250, 100)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(180, 80)
        Me.MinimizeBox = False
        Me.Name = "RadiusPluginMain"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "t"
        Me.Text = "Radius Plugin"
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_radius As System.Windows.Forms.Button
    Friend WithEvents Button_chamfer As System.Windows.Forms.Button
End Class
