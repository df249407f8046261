<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label99 As System.Windows.Forms.Label
    Friend WithEvents lbl_objects As System.Windows.Forms.Label
    Friend WithEvents lbl_collisions As System.Windows.Forms.Label
    Friend WithEvents lbl_TimePhysics As System.Windows.Forms.Label
    Friend WithEvents lbl_TimeTotal As System.Windows.Forms.Label
    Friend WithEvents lbl_Fps As System.Windows.Forms.Label
    Friend WithEvents lbl_FpsStab As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label99 = New System.Windows.Forms.Label
        Me.lbl_objects = New System.Windows.Forms.Label
        Me.lbl_collisions = New System.Windows.Forms.Label
        Me.lbl_TimePhysics = New System.Windows.Forms.Label
        Me.lbl_TimeTotal = New System.Windows.Forms.Label
        Me.lbl_Fps = New System.Windows.Forms.Label
        Me.lbl_FpsStab = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'Label99
        '
        Me.Label99.AutoSize = True
        Me.Label99.BackColor = System.Drawing.Color.Black
        Me.Label99.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.Label99.ForeColor = System.Drawing.Color.Gold
        Me.Label99.Location = New System.Drawing.Point(4, 4)
        Me.Label99.Name = "Label99"
        '
        'lbl_objects
        '
        Me.lbl_objects.AutoSize = True
        Me.lbl_objects.BackColor = System.Drawing.Color.Black
        Me.lbl_objects.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.lbl_objects.ForeColor = System.Drawing.Color.White
        Me.lbl_objects.Location = New System.Drawing.Point(4, 24)
        Me.lbl_objects.Name = "lbl_objects"
        '
        'lbl_collisions
        '
        Me.lbl_collisions.AutoSize = True
        Me.lbl_collisions.BackColor = System.Drawing.Color.Black
        Me.lbl_collisions.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.lbl_collisions.ForeColor = System.Drawing.Color.White
        Me.lbl_collisions.Location = New System.Drawing.Point(4, 40)
        Me.lbl_collisions.Name = "lbl_collisions"
        '
        'lbl_TimePhysics
        '
        Me.lbl_TimePhysics.AutoSize = True
        Me.lbl_TimePhysics.BackColor = System.Drawing.Color.Black
        Me.lbl_TimePhysics.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.lbl_TimePhysics.ForeColor = System.Drawing.Color.White
        Me.lbl_TimePhysics.Location = New System.Drawing.Point(4, 56)
        Me.lbl_TimePhysics.Name = "lbl_TimePhysics"
        '
        'lbl_TimeTotal
        '
        Me.lbl_TimeTotal.AutoSize = True
        Me.lbl_TimeTotal.BackColor = System.Drawing.Color.Black
        Me.lbl_TimeTotal.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.lbl_TimeTotal.ForeColor = System.Drawing.Color.White
        Me.lbl_TimeTotal.Location = New System.Drawing.Point(4, 72)
        Me.lbl_TimeTotal.Name = "lbl_TimeTotal"
        '
        'lbl_Fps
        '
        Me.lbl_Fps.AutoSize = True
        Me.lbl_Fps.BackColor = System.Drawing.Color.Black
        Me.lbl_Fps.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.lbl_Fps.ForeColor = System.Drawing.Color.White
        Me.lbl_Fps.Location = New System.Drawing.Point(4, 88)
        Me.lbl_Fps.Name = "lbl_Fps"
        '
        'lbl_FpsStab
        '
        Me.lbl_FpsStab.AutoSize = True
        Me.lbl_FpsStab.BackColor = System.Drawing.Color.Black
        Me.lbl_FpsStab.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.lbl_FpsStab.ForeColor = System.Drawing.Color.White
        Me.lbl_FpsStab.Location = New System.Drawing.Point(4, 104)
        Me.lbl_FpsStab.Name = "lbl_FpsStab"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Label99)
        Me.Controls.Add(Me.lbl_objects)
        Me.Controls.Add(Me.lbl_collisions)
        Me.Controls.Add(Me.lbl_TimePhysics)
        Me.Controls.Add(Me.lbl_TimeTotal)
        Me.Controls.Add(Me.lbl_Fps)
        Me.Controls.Add(Me.lbl_FpsStab)
        Me.KeyPreview = True
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BraviMex"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
