<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FPlay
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
    '不要用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FPlay))
        Me.ListT1 = New System.Windows.Forms.ListBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmuScyy = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmuYcyy = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.WebBrowser2 = New System.Windows.Forms.WebBrowser()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ListBox4 = New System.Windows.Forms.ListBox()
        Me.ListL11 = New System.Windows.Forms.ListBox()
        Me.ListL21 = New System.Windows.Forms.ListBox()
        Me.ListL31 = New System.Windows.Forms.ListBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.ListT2 = New System.Windows.Forms.ListBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MPlayer = New AxWMPLib.AxWindowsMediaPlayer()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuWork = New System.Windows.Forms.ToolStripMenuItem()
        Me.管理员用ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWjys = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWjjm = New System.Windows.Forms.ToolStripMenuItem()
        Me.加密字符串ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.取哈希代码ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.图片质量有损压缩ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.从网页中取分类音乐列表ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.关联文件ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Txt2htmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIeyp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSdkz = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSsd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZsd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuYsd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBfsz = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSczq = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDmtms = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBjsd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuJdtp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnufgt = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuZchy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMusic = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCzysb = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuYyqx = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuYyqbx = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelMusic = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelAllMusic = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSeekGc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSxgc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPjgc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBjhx = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBjzx = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGbgcpj = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelgc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuZpbj = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPjbj = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGbbjpj = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBjZm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLbkg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCkyp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBdSeek = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.MPlayer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListT1
        '
        Me.ListT1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListT1.BackColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.ListT1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListT1.ColumnWidth = 15
        Me.ListT1.Enabled = False
        Me.ListT1.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.ListT1.ForeColor = System.Drawing.Color.Yellow
        Me.ListT1.FormattingEnabled = True
        Me.ListT1.ItemHeight = 15
        Me.ListT1.Location = New System.Drawing.Point(174, 7)
        Me.ListT1.Margin = New System.Windows.Forms.Padding(4)
        Me.ListT1.MultiColumn = True
        Me.ListT1.Name = "ListT1"
        Me.ListT1.Size = New System.Drawing.Size(120, 15)
        Me.ListT1.TabIndex = 58
        Me.ToolTip1.SetToolTip(Me.ListT1, "另选音乐链接")
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.ProgressBar1.ForeColor = System.Drawing.Color.Blue
        Me.ProgressBar1.Location = New System.Drawing.Point(174, 7)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(146, 11)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 62
        Me.ProgressBar1.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.DataGridView1)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 94)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(344, 455)
        Me.Panel1.TabIndex = 63
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(103, 30)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(66, 30)
        Me.Button4.TabIndex = 69
        Me.Button4.Text = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.PaleTurquoise
        Me.DataGridView1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.LightSteelBlue
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.ColumnHeadersVisible = False
        Me.DataGridView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridView1.Location = New System.Drawing.Point(95, 22)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowTemplate.Height = 23
        Me.DataGridView1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.ShowEditingIcon = False
        Me.DataGridView1.Size = New System.Drawing.Size(249, 185)
        Me.DataGridView1.TabIndex = 58
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmuScyy, Me.cmuYcyy})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(169, 52)
        '
        'cmuScyy
        '
        Me.cmuScyy.Enabled = False
        Me.cmuScyy.Name = "cmuScyy"
        Me.cmuScyy.Size = New System.Drawing.Size(168, 24)
        Me.cmuScyy.Text = "收藏当前音乐"
        '
        'cmuYcyy
        '
        Me.cmuYcyy.Enabled = False
        Me.cmuYcyy.Name = "cmuYcyy"
        Me.cmuYcyy.Size = New System.Drawing.Size(168, 24)
        Me.cmuYcyy.Text = "从收藏中移出"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.DataGridView2)
        Me.Panel3.Controls.Add(Me.WebBrowser1)
        Me.Panel3.Controls.Add(Me.WebBrowser2)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(95, 22)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(249, 433)
        Me.Panel3.TabIndex = 68
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeColumns = False
        Me.DataGridView2.AllowUserToResizeRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.PaleTurquoise
        Me.DataGridView2.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.LightSkyBlue
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.ColumnHeadersVisible = False
        Me.DataGridView2.Location = New System.Drawing.Point(97, 238)
        Me.DataGridView2.Margin = New System.Windows.Forms.Padding(4)
        Me.DataGridView2.MultiSelect = False
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.RowTemplate.Height = 23
        Me.DataGridView2.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridView2.ShowCellToolTips = False
        Me.DataGridView2.ShowEditingIcon = False
        Me.DataGridView2.Size = New System.Drawing.Size(145, 40)
        Me.DataGridView2.TabIndex = 60
        Me.DataGridView2.Visible = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(-24, 238)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(109, 53)
        Me.WebBrowser1.TabIndex = 69
        Me.WebBrowser1.Visible = False
        '
        'WebBrowser2
        '
        Me.WebBrowser2.Location = New System.Drawing.Point(0, 297)
        Me.WebBrowser2.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser2.Name = "WebBrowser2"
        Me.WebBrowser2.Size = New System.Drawing.Size(245, 132)
        Me.WebBrowser2.TabIndex = 70
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.ListBox4)
        Me.Panel2.Controls.Add(Me.ListL11)
        Me.Panel2.Controls.Add(Me.ListL21)
        Me.Panel2.Controls.Add(Me.ListL31)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 22)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(95, 433)
        Me.Panel2.TabIndex = 67
        '
        'ListBox4
        '
        Me.ListBox4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ListBox4.ColumnWidth = 120
        Me.ListBox4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ListBox4.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListBox4.ForeColor = System.Drawing.Color.Black
        Me.ListBox4.HorizontalScrollbar = True
        Me.ListBox4.ItemHeight = 18
        Me.ListBox4.Items.AddRange(New Object() {"作者主页", "软件推荐", "软件帮助", "-------", "百度搜索", "谷歌搜索", "新浪网站", "腾讯网站", "凤凰网站", "淘宝网站", "优酷网站", "-------", "一听音乐", "九天音乐", "虾米音乐", "-------", "雄狮战歌", "终极虎啸"})
        Me.ListBox4.Location = New System.Drawing.Point(0, 119)
        Me.ListBox4.Margin = New System.Windows.Forms.Padding(4)
        Me.ListBox4.Name = "ListBox4"
        Me.ListBox4.Size = New System.Drawing.Size(91, 310)
        Me.ListBox4.TabIndex = 3
        '
        'ListL11
        '
        Me.ListL11.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ListL11.ColumnWidth = 100
        Me.ListL11.Dock = System.Windows.Forms.DockStyle.Top
        Me.ListL11.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListL11.Font = New System.Drawing.Font("宋体", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.ListL11.ForeColor = System.Drawing.Color.Black
        Me.ListL11.FormattingEnabled = True
        Me.ListL11.ItemHeight = 18
        Me.ListL11.Location = New System.Drawing.Point(0, 0)
        Me.ListL11.Margin = New System.Windows.Forms.Padding(4)
        Me.ListL11.Name = "ListL11"
        Me.ListL11.Size = New System.Drawing.Size(91, 22)
        Me.ListL11.TabIndex = 0
        '
        'ListL21
        '
        Me.ListL21.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ListL21.ColumnWidth = 100
        Me.ListL21.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListL21.ForeColor = System.Drawing.Color.Black
        Me.ListL21.FormattingEnabled = True
        Me.ListL21.HorizontalScrollbar = True
        Me.ListL21.ItemHeight = 18
        Me.ListL21.Location = New System.Drawing.Point(-2, 27)
        Me.ListL21.Margin = New System.Windows.Forms.Padding(4)
        Me.ListL21.Name = "ListL21"
        Me.ListL21.Size = New System.Drawing.Size(93, 22)
        Me.ListL21.TabIndex = 1
        '
        'ListL31
        '
        Me.ListL31.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ListL31.ColumnWidth = 70
        Me.ListL31.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListL31.ForeColor = System.Drawing.Color.Black
        Me.ListL31.HorizontalScrollbar = True
        Me.ListL31.ItemHeight = 18
        Me.ListL31.Location = New System.Drawing.Point(-2, 54)
        Me.ListL31.Margin = New System.Windows.Forms.Padding(4)
        Me.ListL31.Name = "ListL31"
        Me.ListL31.Size = New System.Drawing.Size(93, 40)
        Me.ListL31.TabIndex = 2
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.Wheat
        Me.Panel4.Controls.Add(Me.ProgressBar1)
        Me.Panel4.Controls.Add(Me.ListT2)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(344, 22)
        Me.Panel4.TabIndex = 64
        '
        'ListT2
        '
        Me.ListT2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ListT2.ColumnWidth = 10
        Me.ListT2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListT2.Enabled = False
        Me.ListT2.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.ListT2.FormattingEnabled = True
        Me.ListT2.ItemHeight = 15
        Me.ListT2.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z", "*"})
        Me.ListT2.Location = New System.Drawing.Point(0, 0)
        Me.ListT2.Margin = New System.Windows.Forms.Padding(4)
        Me.ListT2.MultiColumn = True
        Me.ListT2.Name = "ListT2"
        Me.ListT2.Size = New System.Drawing.Size(344, 22)
        Me.ListT2.TabIndex = 1
        '
        'MPlayer
        '
        Me.MPlayer.Dock = System.Windows.Forms.DockStyle.Top
        Me.MPlayer.Enabled = True
        Me.MPlayer.Location = New System.Drawing.Point(0, 31)
        Me.MPlayer.Margin = New System.Windows.Forms.Padding(4)
        Me.MPlayer.Name = "MPlayer"
        Me.MPlayer.OcxState = CType(resources.GetObject("MPlayer.OcxState"), System.Windows.Forms.AxHost.State)
        Me.MPlayer.Size = New System.Drawing.Size(344, 63)
        Me.MPlayer.TabIndex = 20
        '
        'MenuStrip1
        '
        Me.MenuStrip1.AutoSize = False
        Me.MenuStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.MenuStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MenuStrip1.GripMargin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuMusic, Me.mnuLbkg, Me.mnuCkyp, Me.mnuCancel, Me.mnuBdSeek})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(344, 31)
        Me.MenuStrip1.TabIndex = 6
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator3, Me.mnuWork, Me.mnuIeyp, Me.mnuSdkz, Me.mnuBfsz, Me.mnufgt, Me.mnuZchy, Me.mnuExit})
        Me.mnuFile.ForeColor = System.Drawing.Color.Yellow
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Padding = New System.Windows.Forms.Padding(0)
        Me.mnuFile.Size = New System.Drawing.Size(43, 27)
        Me.mnuFile.Text = "文件"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(165, 6)
        '
        'mnuWork
        '
        Me.mnuWork.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.管理员用ToolStripMenuItem, Me.关联文件ToolStripMenuItem, Me.Txt2htmToolStripMenuItem})
        Me.mnuWork.Name = "mnuWork"
        Me.mnuWork.Size = New System.Drawing.Size(168, 24)
        Me.mnuWork.Text = "操作"
        Me.mnuWork.Visible = False
        '
        '管理员用ToolStripMenuItem
        '
        Me.管理员用ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWjys, Me.mnuWjjm, Me.加密字符串ToolStripMenuItem, Me.取哈希代码ToolStripMenuItem, Me.图片质量有损压缩ToolStripMenuItem, Me.从网页中取分类音乐列表ToolStripMenuItem})
        Me.管理员用ToolStripMenuItem.Name = "管理员用ToolStripMenuItem"
        Me.管理员用ToolStripMenuItem.Size = New System.Drawing.Size(138, 24)
        Me.管理员用ToolStripMenuItem.Text = "管理员用"
        '
        'mnuWjys
        '
        Me.mnuWjys.Name = "mnuWjys"
        Me.mnuWjys.Size = New System.Drawing.Size(243, 24)
        Me.mnuWjys.Text = "文件压缩"
        '
        'mnuWjjm
        '
        Me.mnuWjjm.Name = "mnuWjjm"
        Me.mnuWjjm.Size = New System.Drawing.Size(243, 24)
        Me.mnuWjjm.Text = "文件加密"
        '
        '加密字符串ToolStripMenuItem
        '
        Me.加密字符串ToolStripMenuItem.Name = "加密字符串ToolStripMenuItem"
        Me.加密字符串ToolStripMenuItem.Size = New System.Drawing.Size(243, 24)
        Me.加密字符串ToolStripMenuItem.Text = "加密字符串"
        '
        '取哈希代码ToolStripMenuItem
        '
        Me.取哈希代码ToolStripMenuItem.Name = "取哈希代码ToolStripMenuItem"
        Me.取哈希代码ToolStripMenuItem.Size = New System.Drawing.Size(243, 24)
        Me.取哈希代码ToolStripMenuItem.Text = "取哈希代码"
        '
        '图片质量有损压缩ToolStripMenuItem
        '
        Me.图片质量有损压缩ToolStripMenuItem.Name = "图片质量有损压缩ToolStripMenuItem"
        Me.图片质量有损压缩ToolStripMenuItem.Size = New System.Drawing.Size(243, 24)
        Me.图片质量有损压缩ToolStripMenuItem.Text = "图片质量有损压缩"
        '
        '从网页中取分类音乐列表ToolStripMenuItem
        '
        Me.从网页中取分类音乐列表ToolStripMenuItem.Name = "从网页中取分类音乐列表ToolStripMenuItem"
        Me.从网页中取分类音乐列表ToolStripMenuItem.Size = New System.Drawing.Size(243, 24)
        Me.从网页中取分类音乐列表ToolStripMenuItem.Text = "从网页中取分类音乐列表"
        '
        '关联文件ToolStripMenuItem
        '
        Me.关联文件ToolStripMenuItem.Name = "关联文件ToolStripMenuItem"
        Me.关联文件ToolStripMenuItem.Size = New System.Drawing.Size(138, 24)
        Me.关联文件ToolStripMenuItem.Text = "关联文件"
        '
        'Txt2htmToolStripMenuItem
        '
        Me.Txt2htmToolStripMenuItem.Name = "Txt2htmToolStripMenuItem"
        Me.Txt2htmToolStripMenuItem.Size = New System.Drawing.Size(138, 24)
        Me.Txt2htmToolStripMenuItem.Text = "txt2htm"
        '
        'mnuIeyp
        '
        Me.mnuIeyp.Name = "mnuIeyp"
        Me.mnuIeyp.Size = New System.Drawing.Size(168, 24)
        Me.mnuIeyp.Text = "重启音乐画面"
        '
        'mnuSdkz
        '
        Me.mnuSdkz.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSsd, Me.mnuZsd, Me.mnuYsd})
        Me.mnuSdkz.Name = "mnuSdkz"
        Me.mnuSdkz.Size = New System.Drawing.Size(168, 24)
        Me.mnuSdkz.Text = "声道控制"
        '
        'mnuSsd
        '
        Me.mnuSsd.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.mnuSsd.Name = "mnuSsd"
        Me.mnuSsd.Size = New System.Drawing.Size(123, 24)
        Me.mnuSsd.Text = "双声道"
        '
        'mnuZsd
        '
        Me.mnuZsd.Name = "mnuZsd"
        Me.mnuZsd.Size = New System.Drawing.Size(123, 24)
        Me.mnuZsd.Text = "左声道"
        '
        'mnuYsd
        '
        Me.mnuYsd.Name = "mnuYsd"
        Me.mnuYsd.Size = New System.Drawing.Size(123, 24)
        Me.mnuYsd.Text = "右声道"
        '
        'mnuBfsz
        '
        Me.mnuBfsz.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSczq, Me.mnuDmtms, Me.mnuBjsd, Me.mnuJdtp})
        Me.mnuBfsz.Name = "mnuBfsz"
        Me.mnuBfsz.Size = New System.Drawing.Size(168, 24)
        Me.mnuBfsz.Text = "播放设置"
        '
        'mnuSczq
        '
        Me.mnuSczq.Checked = True
        Me.mnuSczq.CheckOnClick = True
        Me.mnuSczq.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuSczq.Name = "mnuSczq"
        Me.mnuSczq.Size = New System.Drawing.Size(153, 24)
        Me.mnuSczq.Text = "视窗置前"
        '
        'mnuDmtms
        '
        Me.mnuDmtms.Checked = True
        Me.mnuDmtms.CheckOnClick = True
        Me.mnuDmtms.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuDmtms.Name = "mnuDmtms"
        Me.mnuDmtms.Size = New System.Drawing.Size(153, 24)
        Me.mnuDmtms.Text = "多媒体模式"
        '
        'mnuBjsd
        '
        Me.mnuBjsd.CheckOnClick = True
        Me.mnuBjsd.Name = "mnuBjsd"
        Me.mnuBjsd.Size = New System.Drawing.Size(153, 24)
        Me.mnuBjsd.Text = "快速背景"
        '
        'mnuJdtp
        '
        Me.mnuJdtp.CheckOnClick = True
        Me.mnuJdtp.Name = "mnuJdtp"
        Me.mnuJdtp.Size = New System.Drawing.Size(153, 24)
        Me.mnuJdtp.Text = "较大图片"
        '
        'mnufgt
        '
        Me.mnufgt.Name = "mnufgt"
        Me.mnufgt.Size = New System.Drawing.Size(165, 6)
        '
        'mnuZchy
        '
        Me.mnuZchy.Name = "mnuZchy"
        Me.mnuZchy.Size = New System.Drawing.Size(168, 24)
        Me.mnuZchy.Text = "注册会员..."
        Me.mnuZchy.Visible = False
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(168, 24)
        Me.mnuExit.Text = "退出系统"
        '
        'mnuMusic
        '
        Me.mnuMusic.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCzysb, Me.mnuYyqx, Me.mnuYyqbx, Me.mnuDelMusic, Me.mnuDelAllMusic, Me.ToolStripSeparator1, Me.mnuSeekGc, Me.mnuSxgc, Me.mnuPjgc, Me.mnuDelgc, Me.ToolStripSeparator2, Me.mnuZpbj, Me.mnuPjbj, Me.mnuGbbjpj, Me.mnuBjZm})
        Me.mnuMusic.ForeColor = System.Drawing.Color.Yellow
        Me.mnuMusic.Name = "mnuMusic"
        Me.mnuMusic.Padding = New System.Windows.Forms.Padding(0)
        Me.mnuMusic.Size = New System.Drawing.Size(38, 27)
        Me.mnuMusic.Text = "MV"
        '
        'mnuCzysb
        '
        Me.mnuCzysb.Enabled = False
        Me.mnuCzysb.Name = "mnuCzysb"
        Me.mnuCzysb.Size = New System.Drawing.Size(243, 24)
        Me.mnuCzysb.Text = "重制音乐压缩包"
        '
        'mnuYyqx
        '
        Me.mnuYyqx.Name = "mnuYyqx"
        Me.mnuYyqx.Size = New System.Drawing.Size(243, 24)
        Me.mnuYyqx.Text = "音乐全选"
        '
        'mnuYyqbx
        '
        Me.mnuYyqbx.Name = "mnuYyqbx"
        Me.mnuYyqbx.Size = New System.Drawing.Size(243, 24)
        Me.mnuYyqbx.Text = "音乐全不选"
        '
        'mnuDelMusic
        '
        Me.mnuDelMusic.Enabled = False
        Me.mnuDelMusic.Name = "mnuDelMusic"
        Me.mnuDelMusic.Size = New System.Drawing.Size(243, 24)
        Me.mnuDelMusic.Text = "删除当前音乐"
        '
        'mnuDelAllMusic
        '
        Me.mnuDelAllMusic.Name = "mnuDelAllMusic"
        Me.mnuDelAllMusic.Size = New System.Drawing.Size(243, 24)
        Me.mnuDelAllMusic.Text = "删除全部已听音乐"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(240, 6)
        '
        'mnuSeekGc
        '
        Me.mnuSeekGc.Enabled = False
        Me.mnuSeekGc.Name = "mnuSeekGc"
        Me.mnuSeekGc.Size = New System.Drawing.Size(243, 24)
        Me.mnuSeekGc.Text = "搜索歌词"
        '
        'mnuSxgc
        '
        Me.mnuSxgc.Enabled = False
        Me.mnuSxgc.Name = "mnuSxgc"
        Me.mnuSxgc.Size = New System.Drawing.Size(243, 24)
        Me.mnuSxgc.Text = "刷新歌词"
        '
        'mnuPjgc
        '
        Me.mnuPjgc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBjhx, Me.mnuBjzx, Me.mnuGbgcpj})
        Me.mnuPjgc.Enabled = False
        Me.mnuPjgc.Name = "mnuPjgc"
        Me.mnuPjgc.Size = New System.Drawing.Size(243, 24)
        Me.mnuPjgc.Text = "编辑歌词"
        '
        'mnuBjhx
        '
        Me.mnuBjhx.Name = "mnuBjhx"
        Me.mnuBjhx.Size = New System.Drawing.Size(168, 24)
        Me.mnuBjhx.Text = "编辑行序"
        '
        'mnuBjzx
        '
        Me.mnuBjzx.Name = "mnuBjzx"
        Me.mnuBjzx.Size = New System.Drawing.Size(168, 24)
        Me.mnuBjzx.Text = "编辑字序"
        '
        'mnuGbgcpj
        '
        Me.mnuGbgcpj.Enabled = False
        Me.mnuGbgcpj.Name = "mnuGbgcpj"
        Me.mnuGbgcpj.Size = New System.Drawing.Size(168, 24)
        Me.mnuGbgcpj.Text = "关闭歌词编辑"
        '
        'mnuDelgc
        '
        Me.mnuDelgc.Enabled = False
        Me.mnuDelgc.Name = "mnuDelgc"
        Me.mnuDelgc.Size = New System.Drawing.Size(243, 24)
        Me.mnuDelgc.Text = "删除歌词"
        Me.mnuDelgc.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(240, 6)
        '
        'mnuZpbj
        '
        Me.mnuZpbj.CheckOnClick = True
        Me.mnuZpbj.Name = "mnuZpbj"
        Me.mnuZpbj.Size = New System.Drawing.Size(243, 24)
        Me.mnuZpbj.Text = "照片目录做背景"
        '
        'mnuPjbj
        '
        Me.mnuPjbj.Enabled = False
        Me.mnuPjbj.Name = "mnuPjbj"
        Me.mnuPjbj.Size = New System.Drawing.Size(243, 24)
        Me.mnuPjbj.Text = "编辑背景"
        '
        'mnuGbbjpj
        '
        Me.mnuGbbjpj.Enabled = False
        Me.mnuGbbjpj.Name = "mnuGbbjpj"
        Me.mnuGbbjpj.Size = New System.Drawing.Size(243, 24)
        Me.mnuGbbjpj.Text = "关闭背景编辑"
        '
        'mnuBjZm
        '
        Me.mnuBjZm.Enabled = False
        Me.mnuBjZm.Name = "mnuBjZm"
        Me.mnuBjZm.Size = New System.Drawing.Size(243, 24)
        Me.mnuBjZm.Text = "当前音乐背景图设为桌面"
        '
        'mnuLbkg
        '
        Me.mnuLbkg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuLbkg.Image = My.Resources.Resources.上箭头
        Me.mnuLbkg.Name = "mnuLbkg"
        Me.mnuLbkg.Padding = New System.Windows.Forms.Padding(0)
        Me.mnuLbkg.Size = New System.Drawing.Size(20, 27)
        Me.mnuLbkg.Text = "sl"
        Me.mnuLbkg.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.mnuLbkg.ToolTipText = "窗口收拢开关"
        '
        'mnuCkyp
        '
        Me.mnuCkyp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuCkyp.Enabled = False
        Me.mnuCkyp.Image = CType(resources.GetObject("mnuCkyp.Image"), System.Drawing.Image)
        Me.mnuCkyp.Name = "mnuCkyp"
        Me.mnuCkyp.Padding = New System.Windows.Forms.Padding(0)
        Me.mnuCkyp.Size = New System.Drawing.Size(20, 27)
        Me.mnuCkyp.Text = "45"
        Me.mnuCkyp.ToolTipText = "在窗口中打开乐谱"
        '
        'mnuCancel
        '
        Me.mnuCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuCancel.Enabled = False
        Me.mnuCancel.ForeColor = System.Drawing.Color.White
        Me.mnuCancel.Image = My.Resources.Resources._stop
        Me.mnuCancel.Name = "mnuCancel"
        Me.mnuCancel.Padding = New System.Windows.Forms.Padding(0)
        Me.mnuCancel.Size = New System.Drawing.Size(20, 27)
        Me.mnuCancel.Text = "中止"
        Me.mnuCancel.ToolTipText = "中止搜索"
        Me.mnuCancel.Visible = False
        '
        'mnuBdSeek
        '
        Me.mnuBdSeek.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuBdSeek.Enabled = False
        Me.mnuBdSeek.Image = My.Resources.Resources.seekBd
        Me.mnuBdSeek.Name = "mnuBdSeek"
        Me.mnuBdSeek.Padding = New System.Windows.Forms.Padding(0)
        Me.mnuBdSeek.Size = New System.Drawing.Size(20, 27)
        Me.mnuBdSeek.Text = "百度"
        Me.mnuBdSeek.ToolTipText = "百度音乐搜索"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Black
        Me.Label1.Image = My.Resources.Resources.流动音符2静
        Me.Label1.Location = New System.Drawing.Point(294, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 29)
        Me.Label1.TabIndex = 72
        Me.Label1.Text = "Label1"
        '
        'FPlay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(344, 549)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListT1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MPlayer)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(362, 1000)
        Me.MinimumSize = New System.Drawing.Size(362, 94)
        Me.Name = "FPlay"
        Me.Text = "旭日MV  9.0"
        Me.Panel1.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        CType(Me.MPlayer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
