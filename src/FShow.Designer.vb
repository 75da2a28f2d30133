<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FShow
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FShow))
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.nuDown1 = New System.Windows.Forms.NumericUpDown()
        Me.nuDown2 = New System.Windows.Forms.NumericUpDown()
        Me.nuDown3 = New System.Windows.Forms.NumericUpDown()
        Me.LabYp = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.AFlash = New AxShockwaveFlashObjects.AxShockwaveFlash()
        CType(Me.nuDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nuDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nuDown3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.AFlash, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BackgroundWorker2
        '
        Me.BackgroundWorker2.WorkerSupportsCancellation = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'nuDown1
        '
        Me.nuDown1.BackColor = System.Drawing.Color.White
        Me.nuDown1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.nuDown1.Enabled = False
        Me.nuDown1.Font = New System.Drawing.Font("宋体", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.nuDown1.ForeColor = System.Drawing.Color.Black
        Me.nuDown1.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nuDown1.Location = New System.Drawing.Point(2, 26)
        Me.nuDown1.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
        Me.nuDown1.Minimum = New Decimal(New Integer() {150, 0, 0, 0})
        Me.nuDown1.Name = "nuDown1"
        Me.nuDown1.Size = New System.Drawing.Size(17, 24)
        Me.nuDown1.TabIndex = 70
        Me.nuDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.nuDown1, "乐谱透明度")
        Me.nuDown1.Value = New Decimal(New Integer() {200, 0, 0, 0})
        '
        'nuDown2
        '
        Me.nuDown2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.nuDown2.Enabled = False
        Me.nuDown2.Font = New System.Drawing.Font("宋体", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.nuDown2.Location = New System.Drawing.Point(2, 54)
        Me.nuDown2.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nuDown2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nuDown2.Name = "nuDown2"
        Me.nuDown2.Size = New System.Drawing.Size(17, 24)
        Me.nuDown2.TabIndex = 71
        Me.ToolTip1.SetToolTip(Me.nuDown2, "乐谱移动")
        Me.nuDown2.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'nuDown3
        '
        Me.nuDown3.BackColor = System.Drawing.Color.White
        Me.nuDown3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.nuDown3.Enabled = False
        Me.nuDown3.Font = New System.Drawing.Font("宋体", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.nuDown3.ForeColor = System.Drawing.Color.White
        Me.nuDown3.Location = New System.Drawing.Point(2, 82)
        Me.nuDown3.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.nuDown3.Minimum = New Decimal(New Integer() {30, 0, 0, -2147483648})
        Me.nuDown3.Name = "nuDown3"
        Me.nuDown3.Size = New System.Drawing.Size(17, 24)
        Me.nuDown3.TabIndex = 74
        Me.nuDown3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.nuDown3, "歌词时序微调")
        '
        'LabYp
        '
        Me.LabYp.BackColor = System.Drawing.SystemColors.Control
        Me.LabYp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabYp.Image = My.Resources.jptb
        Me.LabYp.Location = New System.Drawing.Point(2, 2)
        Me.LabYp.Name = "LabYp"
        Me.LabYp.Size = New System.Drawing.Size(18, 20)
        Me.LabYp.TabIndex = 75
        Me.ToolTip1.SetToolTip(Me.LabYp, "乐谱开关")
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.LabYp)
        Me.Panel1.Controls.Add(Me.nuDown3)
        Me.Panel1.Controls.Add(Me.nuDown2)
        Me.Panel1.Controls.Add(Me.nuDown1)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(25, 111)
        Me.Panel1.TabIndex = 72
        Me.Panel1.Visible = False
        '
        'AFlash
        '
        Me.AFlash.Enabled = True
        Me.AFlash.Location = New System.Drawing.Point(83, 87)
        Me.AFlash.Name = "AFlash"
        Me.AFlash.OcxState = CType(resources.GetObject("AFlash.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AFlash.Size = New System.Drawing.Size(240, 240)
        Me.AFlash.TabIndex = 73
        Me.AFlash.Visible = False
        '
        'FShow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.光影舞台
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(344, 237)
        Me.Controls.Add(Me.AFlash)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(350, 270)
        Me.Name = "FShow"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "音乐画面窗口"
        CType(Me.nuDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nuDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nuDown3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.AFlash, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    Friend WithEvents nuDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nuDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents AFlash As AxShockwaveFlashObjects.AxShockwaveFlash
    Friend WithEvents nuDown3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabYp As System.Windows.Forms.Label
End Class
