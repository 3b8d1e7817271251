Partial Class RunningForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RunningForm))
        Me.BeginTest = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.panel1 = New System.Windows.Forms.StatusBarPanel
        Me.AbortTest = New System.Windows.Forms.Button
        CType(Me.panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BeginTest
        '
        Me.BeginTest.Location = New System.Drawing.Point(8, 36)
        Me.BeginTest.Name = "BeginTest"
        Me.BeginTest.Size = New System.Drawing.Size(272, 23)
        Me.BeginTest.TabIndex = 0
        Me.BeginTest.Text = "Begin Test Sequence"
        Me.BeginTest.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(9, 70)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(272, 16)
        Me.ProgressBar1.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(272, 23)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "LabTracer 2.0 Run Time Engine"
        '
        'StatusBar1
        '
        Me.StatusBar1.Cursor = System.Windows.Forms.Cursors.Default
        Me.StatusBar1.Location = New System.Drawing.Point(0, 91)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.panel1})
        Me.StatusBar1.Size = New System.Drawing.Size(292, 32)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 6
        Me.StatusBar1.Text = "StatusBar1"
        '
        'panel1
        '
        Me.panel1.Icon = CType(resources.GetObject("panel1.Icon"), System.Drawing.Icon)
        Me.panel1.Text = "Ready..."
        Me.panel1.Width = 292
        '
        'AbortTest
        '
        Me.AbortTest.Enabled = False
        Me.AbortTest.Location = New System.Drawing.Point(9, 36)
        Me.AbortTest.Name = "AbortTest"
        Me.AbortTest.Size = New System.Drawing.Size(272, 23)
        Me.AbortTest.TabIndex = 7
        Me.AbortTest.Text = "Abort Test Sequence"
        '
        'RunningForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 123)
        Me.ControlBox = False
        Me.Controls.Add(Me.AbortTest)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.BeginTest)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(400, 400)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RunningForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LabTracer 2.0 Run Time Engine Status"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        CType(Me.panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents panel1 As System.Windows.Forms.StatusBarPanel
    Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents BeginTest As System.Windows.Forms.Button
    Friend WithEvents AbortTest As System.Windows.Forms.Button

End Class
