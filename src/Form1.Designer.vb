Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents infoLab As System.Windows.Forms.Label
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents waitLab As System.Windows.Forms.Label
    Private Sub InitializeComponent()
        Me.btnSet = New System.Windows.Forms.Button
        Me.infoLab = New System.Windows.Forms.Label
        Me.pBar = New System.Windows.Forms.ProgressBar
        Me.waitLab = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnSet
        '
        Me.btnSet.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Bold)
        Me.btnSet.Location = New System.Drawing.Point(200, 208)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(400, 64)
        Me.btnSet.TabIndex = 3
        Me.btnSet.Text = "Start"
        '
        'infoLab
        '
        Me.infoLab.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Bold)
        Me.infoLab.ForeColor = System.Drawing.Color.White
        Me.infoLab.Location = New System.Drawing.Point(40, 32)
        Me.infoLab.Name = "infoLab"
        Me.infoLab.Size = New System.Drawing.Size(720, 120)
        Me.infoLab.Text = "Press ""Start"" to update the MCT7-MC system software for versions V1.0 to VX.X"
        Me.infoLab.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pBar
        '
        Me.pBar.Location = New System.Drawing.Point(50, 390)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(700, 40)
        Me.pBar.Visible = False
        '
        'waitLab
        '
        Me.waitLab.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Bold)
        Me.waitLab.ForeColor = System.Drawing.Color.Yellow
        Me.waitLab.Location = New System.Drawing.Point(50, 324)
        Me.waitLab.Name = "waitLab"
        Me.waitLab.Size = New System.Drawing.Size(700, 44)
        Me.waitLab.Text = "Please Wait....."
        Me.waitLab.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.waitLab.Visible = False
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(800, 480)
        Me.ControlBox = False
        Me.Controls.Add(Me.waitLab)
        Me.Controls.Add(Me.pBar)
        Me.Controls.Add(Me.infoLab)
        Me.Controls.Add(Me.btnSet)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub

End Class
