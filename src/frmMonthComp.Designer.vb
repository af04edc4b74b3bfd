<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMonthComp
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txt期間自 As System.Windows.Forms.TextBox
    Friend WithEvents txt期間至 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dbgMonthComp As System.Windows.Forms.DataGrid
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btn集計 As System.Windows.Forms.Button

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuExit As System.Windows.Forms.MenuItem
    Friend WithEvents txt損益計 As System.Windows.Forms.TextBox
    Friend WithEvents txt回収率計 As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents txt取得価額計 As System.Windows.Forms.TextBox
    Friend WithEvents txt勝敗計 As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMonthComp))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.txt期間自 = New System.Windows.Forms.TextBox
        Me.txt期間至 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.dbgMonthComp = New System.Windows.Forms.DataGrid
        Me.Label2 = New System.Windows.Forms.Label
        Me.btn集計 = New System.Windows.Forms.Button
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuMenuExit = New System.Windows.Forms.MenuItem
        Me.txt損益計 = New System.Windows.Forms.TextBox
        Me.txt取得価額計 = New System.Windows.Forms.TextBox
        Me.txt回収率計 = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.txt勝敗計 = New System.Windows.Forms.TextBox
        CType(Me.dbgMonthComp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(952, 72)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'txt期間自
        '
        Me.txt期間自.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt期間自.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txt期間自.Location = New System.Drawing.Point(128, 24)
        Me.txt期間自.Name = "txt期間自"
        Me.txt期間自.Size = New System.Drawing.Size(104, 23)
        Me.txt期間自.TabIndex = 1
        Me.txt期間自.Text = ""
        Me.txt期間自.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt期間至
        '
        Me.txt期間至.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt期間至.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txt期間至.Location = New System.Drawing.Point(264, 24)
        Me.txt期間至.Name = "txt期間至"
        Me.txt期間至.Size = New System.Drawing.Size(104, 23)
        Me.txt期間至.TabIndex = 2
        Me.txt期間至.Text = ""
        Me.txt期間至.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(240, 24)
        Me.Label1.Name = "Label1"
        ' Mono's Label draws no line of text that does not fit its height: 12 pt needs 19 px.
        Me.Label1.Size = New System.Drawing.Size(16, 19)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "～"
        '
        'dbgMonthComp
        '
        Me.dbgMonthComp.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dbgMonthComp.CaptionFont = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dbgMonthComp.CaptionVisible = False
        Me.dbgMonthComp.DataMember = ""
        Me.dbgMonthComp.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dbgMonthComp.HeaderFont = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dbgMonthComp.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dbgMonthComp.Location = New System.Drawing.Point(8, 80)
        Me.dbgMonthComp.Name = "dbgMonthComp"
        Me.dbgMonthComp.ReadOnly = True
        Me.dbgMonthComp.Size = New System.Drawing.Size(936, 536)
        Me.dbgMonthComp.TabIndex = 4
        Me.dbgMonthComp.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(48, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 24)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "集計期間"
        '
        'btn集計
        '
        Me.btn集計.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btn集計.Location = New System.Drawing.Point(384, 16)
        Me.btn集計.Name = "btn集計"
        Me.btn集計.Size = New System.Drawing.Size(64, 40)
        Me.btn集計.TabIndex = 3
        Me.btn集計.Text = "集計"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.mnuMenuExit})
        Me.MenuItem1.Text = "ﾒﾆｭｰ(&M)"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "-"
        '
        'mnuMenuExit
        '
        Me.mnuMenuExit.Index = 1
        Me.mnuMenuExit.Text = "閉じる(&Q)"
        '
        'txt損益計
        '
        Me.txt損益計.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.txt損益計.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt損益計.Location = New System.Drawing.Point(356, 624)
        Me.txt損益計.Name = "txt損益計"
        Me.txt損益計.ReadOnly = True
        Me.txt損益計.TabIndex = 7
        Me.txt損益計.TabStop = False
        Me.txt損益計.Text = ""
        Me.txt損益計.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt取得価額計
        '
        Me.txt取得価額計.BackColor = System.Drawing.Color.White
        Me.txt取得価額計.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt取得価額計.Location = New System.Drawing.Point(456, 624)
        Me.txt取得価額計.Name = "txt取得価額計"
        Me.txt取得価額計.ReadOnly = True
        Me.txt取得価額計.TabIndex = 8
        Me.txt取得価額計.TabStop = False
        Me.txt取得価額計.Text = ""
        Me.txt取得価額計.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txt回収率計
        '
        Me.txt回収率計.BackColor = System.Drawing.Color.White
        Me.txt回収率計.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt回収率計.Location = New System.Drawing.Point(556, 624)
        Me.txt回収率計.Name = "txt回収率計"
        Me.txt回収率計.ReadOnly = True
        Me.txt回収率計.Size = New System.Drawing.Size(55, 23)
        Me.txt回収率計.TabIndex = 10
        Me.txt回収率計.TabStop = False
        Me.txt回収率計.Text = ""
        Me.txt回収率計.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 624)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(280, 23)
        Me.ProgressBar1.TabIndex = 11
        Me.ProgressBar1.Visible = False
        '
        'txt勝敗計
        '
        Me.txt勝敗計.BackColor = System.Drawing.Color.White
        Me.txt勝敗計.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt勝敗計.Location = New System.Drawing.Point(611, 624)
        Me.txt勝敗計.Name = "txt勝敗計"
        Me.txt勝敗計.ReadOnly = True
        Me.txt勝敗計.Size = New System.Drawing.Size(140, 23)
        Me.txt勝敗計.TabIndex = 12
        Me.txt勝敗計.TabStop = False
        Me.txt勝敗計.Text = ""
        Me.txt勝敗計.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmMonthComp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(952, 649)
        Me.Controls.Add(Me.txt勝敗計)
        Me.Controls.Add(Me.txt回収率計)
        Me.Controls.Add(Me.txt取得価額計)
        Me.Controls.Add(Me.txt損益計)
        Me.Controls.Add(Me.txt期間至)
        Me.Controls.Add(Me.txt期間自)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btn集計)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dbgMonthComp)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMonthComp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "月別損益集計"
        CType(Me.dbgMonthComp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
