<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOpen = New System.Windows.Forms.Button
        Me.lblArea = New System.Windows.Forms.Label
        Me.lblSpacing = New System.Windows.Forms.Label
        Me.nudSpacing = New System.Windows.Forms.NumericUpDown
        Me.lblPDepth = New System.Windows.Forms.Label
        Me.nudPDepth = New System.Windows.Forms.NumericUpDown
        Me.lblPClearance = New System.Windows.Forms.Label
        Me.nudPClearance = New System.Windows.Forms.NumericUpDown
        Me.lblZFeed = New System.Windows.Forms.Label
        Me.nudZFeed = New System.Windows.Forms.NumericUpDown
        Me.lblZSafe = New System.Windows.Forms.Label
        Me.nudZSafe = New System.Windows.Forms.NumericUpDown
        Me.btnSaveProbe = New System.Windows.Forms.Button
        Me.btnSaveLevelled = New System.Windows.Forms.Button
        Me.ProgressBar1 = New Global.AutoLeveller.ProgressBar
        Me.SuspendLayout()
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(12, 12)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(150, 25)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "Open G-code..."
        '
        'lblArea
        '
        Me.lblArea.AutoSize = True
        Me.lblArea.Location = New System.Drawing.Point(170, 12)
        Me.lblArea.Name = "lblArea"
        '
        'lblSpacing
        '
        Me.lblSpacing.AutoSize = True
        Me.lblSpacing.Location = New System.Drawing.Point(12, 52)
        Me.lblSpacing.Name = "lblSpacing"
        Me.lblSpacing.Text = "Spacing"
        '
        'nudSpacing
        '
        Me.nudSpacing.DecimalPlaces = 2
        Me.nudSpacing.Location = New System.Drawing.Point(170, 50)
        Me.nudSpacing.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudSpacing.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudSpacing.Name = "nudSpacing"
        Me.nudSpacing.Size = New System.Drawing.Size(100, 20)
        Me.nudSpacing.TabIndex = 1
        Me.nudSpacing.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'lblPDepth
        '
        Me.lblPDepth.AutoSize = True
        Me.lblPDepth.Location = New System.Drawing.Point(12, 78)
        Me.lblPDepth.Name = "lblPDepth"
        Me.lblPDepth.Text = "Probe depth (PDepth)"
        '
        'nudPDepth
        '
        Me.nudPDepth.DecimalPlaces = 2
        Me.nudPDepth.Location = New System.Drawing.Point(170, 76)
        Me.nudPDepth.Maximum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudPDepth.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.nudPDepth.Name = "nudPDepth"
        Me.nudPDepth.Size = New System.Drawing.Size(100, 20)
        Me.nudPDepth.TabIndex = 2
        Me.nudPDepth.Value = New Decimal(New Integer() {1, 0, 0, -2147483648})
        '
        'lblPClearance
        '
        Me.lblPClearance.AutoSize = True
        Me.lblPClearance.Location = New System.Drawing.Point(12, 104)
        Me.lblPClearance.Name = "lblPClearance"
        Me.lblPClearance.Text = "Clearance (PClearance)"
        '
        'nudPClearance
        '
        Me.nudPClearance.DecimalPlaces = 2
        Me.nudPClearance.Location = New System.Drawing.Point(170, 102)
        Me.nudPClearance.Name = "nudPClearance"
        Me.nudPClearance.Size = New System.Drawing.Size(100, 20)
        Me.nudPClearance.TabIndex = 3
        Me.nudPClearance.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblZFeed
        '
        Me.lblZFeed.AutoSize = True
        Me.lblZFeed.Location = New System.Drawing.Point(12, 130)
        Me.lblZFeed.Name = "lblZFeed"
        Me.lblZFeed.Text = "Probe feed (ZFeed)"
        '
        'nudZFeed
        '
        Me.nudZFeed.Location = New System.Drawing.Point(170, 128)
        Me.nudZFeed.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudZFeed.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudZFeed.Name = "nudZFeed"
        Me.nudZFeed.Size = New System.Drawing.Size(100, 20)
        Me.nudZFeed.TabIndex = 4
        Me.nudZFeed.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'lblZSafe
        '
        Me.lblZSafe.AutoSize = True
        Me.lblZSafe.Location = New System.Drawing.Point(12, 156)
        Me.lblZSafe.Name = "lblZSafe"
        Me.lblZSafe.Text = "Safe Z (ZSafe)"
        '
        'nudZSafe
        '
        Me.nudZSafe.DecimalPlaces = 2
        Me.nudZSafe.Location = New System.Drawing.Point(170, 154)
        Me.nudZSafe.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudZSafe.Name = "nudZSafe"
        Me.nudZSafe.Size = New System.Drawing.Size(100, 20)
        Me.nudZSafe.TabIndex = 5
        Me.nudZSafe.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'btnSaveProbe
        '
        Me.btnSaveProbe.Enabled = False
        Me.btnSaveProbe.Location = New System.Drawing.Point(12, 188)
        Me.btnSaveProbe.Name = "btnSaveProbe"
        Me.btnSaveProbe.Size = New System.Drawing.Size(150, 25)
        Me.btnSaveProbe.TabIndex = 6
        Me.btnSaveProbe.Text = "Save probe file..."
        '
        'btnSaveLevelled
        '
        Me.btnSaveLevelled.Enabled = False
        Me.btnSaveLevelled.Location = New System.Drawing.Point(170, 188)
        Me.btnSaveLevelled.Name = "btnSaveLevelled"
        Me.btnSaveLevelled.Size = New System.Drawing.Size(150, 25)
        Me.btnSaveLevelled.TabIndex = 7
        Me.btnSaveLevelled.Text = "Save levelled file..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 225)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(308, 30)
        Me.ProgressBar1.TabIndex = 8
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(380, 270)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.lblArea)
        Me.Controls.Add(Me.lblSpacing)
        Me.Controls.Add(Me.nudSpacing)
        Me.Controls.Add(Me.lblPDepth)
        Me.Controls.Add(Me.nudPDepth)
        Me.Controls.Add(Me.lblPClearance)
        Me.Controls.Add(Me.nudPClearance)
        Me.Controls.Add(Me.lblZFeed)
        Me.Controls.Add(Me.nudZFeed)
        Me.Controls.Add(Me.lblZSafe)
        Me.Controls.Add(Me.nudZSafe)
        Me.Controls.Add(Me.btnSaveProbe)
        Me.Controls.Add(Me.btnSaveLevelled)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Name = "MainForm"
        Me.Text = "AutoLeveller"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents lblArea As System.Windows.Forms.Label
    Friend WithEvents lblSpacing As System.Windows.Forms.Label
    Friend WithEvents nudSpacing As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPDepth As System.Windows.Forms.Label
    Friend WithEvents nudPDepth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPClearance As System.Windows.Forms.Label
    Friend WithEvents nudPClearance As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblZFeed As System.Windows.Forms.Label
    Friend WithEvents nudZFeed As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblZSafe As System.Windows.Forms.Label
    Friend WithEvents nudZSafe As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnSaveProbe As System.Windows.Forms.Button
    Friend WithEvents btnSaveLevelled As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As Global.AutoLeveller.ProgressBar

End Class
