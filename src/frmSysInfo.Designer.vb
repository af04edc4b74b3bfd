Option Strict On
Option Explicit On 

Partial Class frmSysInfo
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuExit As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl試用版 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btn解除キー As System.Windows.Forms.Button
    Friend WithEvents chk配当金税 As System.Windows.Forms.CheckBox
    Friend WithEvents chk譲渡税 As System.Windows.Forms.CheckBox
    Friend WithEvents chk訂正可否 As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSysInfo))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuMenuExit = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lbl試用版 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btn解除キー = New System.Windows.Forms.Button
        Me.chk配当金税 = New System.Windows.Forms.CheckBox
        Me.chk譲渡税 = New System.Windows.Forms.CheckBox
        Me.chk訂正可否 = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMenuExit})
        Me.MenuItem1.Text = "ﾒﾆｭｰ(&M)"
        '
        'mnuMenuExit
        '
        Me.mnuMenuExit.Index = 0
        Me.mnuMenuExit.Text = "閉じる(&Q)"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 24)
        Me.Label1.Name = "Label1"
        ' Mono's Label draws no line of text that does not fit its height: 12 pt needs 19 px (so do Label2 and lbl試用版).
        Me.Label1.Size = New System.Drawing.Size(280, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "株売買損益管理 for .NET  "
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(32, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 19)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Version 1.10"
        '
        'lbl試用版
        '
        Me.lbl試用版.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl試用版.ForeColor = System.Drawing.Color.Red
        Me.lbl試用版.Location = New System.Drawing.Point(176, 48)
        Me.lbl試用版.Name = "lbl試用版"
        Me.lbl試用版.Size = New System.Drawing.Size(64, 19)
        Me.lbl試用版.TabIndex = 2
        Me.lbl試用版.Text = "試用版"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(32, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(216, 48)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Copyright (C) 2006 GarmeRo All rights reserved"
        '
        'btn解除キー
        '
        Me.btn解除キー.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btn解除キー.Location = New System.Drawing.Point(280, 24)
        Me.btn解除キー.Name = "btn解除キー"
        Me.btn解除キー.Size = New System.Drawing.Size(72, 40)
        Me.btn解除キー.TabIndex = 4
        Me.btn解除キー.Text = "解除キー"
        '
        'chk配当金税
        '
        Me.chk配当金税.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chk配当金税.ForeColor = System.Drawing.Color.Blue
        Me.chk配当金税.Location = New System.Drawing.Point(48, 152)
        Me.chk配当金税.Name = "chk配当金税"
        Me.chk配当金税.Size = New System.Drawing.Size(312, 24)
        Me.chk配当金税.TabIndex = 7
        Me.chk配当金税.Text = "配当金税（所得税、住民税）の自動計算"
        '
        'chk譲渡税
        '
        Me.chk譲渡税.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chk譲渡税.ForeColor = System.Drawing.Color.Blue
        Me.chk譲渡税.Location = New System.Drawing.Point(48, 120)
        Me.chk譲渡税.Name = "chk譲渡税"
        Me.chk譲渡税.Size = New System.Drawing.Size(312, 24)
        Me.chk譲渡税.TabIndex = 8
        Me.chk譲渡税.Text = "譲渡税（所得税、住民税）の自動計算"
        '
        'chk訂正可否
        '
        Me.chk訂正可否.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chk訂正可否.ForeColor = System.Drawing.Color.Blue
        Me.chk訂正可否.Location = New System.Drawing.Point(48, 184)
        Me.chk訂正可否.Name = "chk訂正可否"
        Me.chk訂正可否.Size = New System.Drawing.Size(312, 24)
        Me.chk訂正可否.TabIndex = 9
        Me.chk訂正可否.Text = "自動計算項目の訂正可否"
        Me.chk訂正可否.Visible = False
        '
        'frmSysInfo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(392, 217)
        Me.Controls.Add(Me.chk訂正可否)
        Me.Controls.Add(Me.chk譲渡税)
        Me.Controls.Add(Me.chk配当金税)
        Me.Controls.Add(Me.btn解除キー)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lbl試用版)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmSysInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "システム情報"
        Me.ResumeLayout(False)

    End Sub

End Class
