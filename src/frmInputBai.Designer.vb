Partial Class frmInputBai
    Inherits System.Windows.Forms.Form

    'Form は、コンポーネント一覧に後処理を実行するために dispose をオーバーライドします。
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
    Friend WithEvents mnuMenuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuTriHistory As System.Windows.Forms.MenuItem
    Friend WithEvents DsKabu1 As dsKabu
    Friend WithEvents btnToriHistory As System.Windows.Forms.Button
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents dbgKai As System.Windows.Forms.DataGrid
    Friend WithEvents dbgUri As System.Windows.Forms.DataGrid
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents lstMei As System.Windows.Forms.ListBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmInputBai))
        Me.dbgKai = New System.Windows.Forms.DataGrid
        Me.dbgUri = New System.Windows.Forms.DataGrid
        Me.lstMei = New System.Windows.Forms.ListBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuMenuTriHistory = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuMenuExit = New System.Windows.Forms.MenuItem
        Me.btnToriHistory = New System.Windows.Forms.Button
        CType(Me.dbgKai, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dbgUri, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dbgKai
        '
        Me.dbgKai.AllowSorting = False
        Me.dbgKai.BackgroundColor = System.Drawing.Color.FromArgb(215, 215, 255)
        Me.dbgKai.CaptionText = "買いデータ入力（Ｆ１１）"
        Me.dbgKai.DataMember = ""
        Me.dbgKai.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dbgKai.Location = New System.Drawing.Point(8, 8)
        Me.dbgKai.Name = "dbgKai"
        Me.dbgKai.RowHeaderWidth = 20
        Me.dbgKai.Size = New System.Drawing.Size(800, 304)
        Me.dbgKai.TabIndex = 0
        '
        'dbgUri
        '
        Me.dbgUri.AllowSorting = False
        Me.dbgUri.BackgroundColor = System.Drawing.Color.FromArgb(196, 196, 136)
        Me.dbgUri.CaptionText = "売りデータ入力（Ｆ１２）"
        Me.dbgUri.DataMember = ""
        Me.dbgUri.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dbgUri.Location = New System.Drawing.Point(8, 336)
        Me.dbgUri.Name = "dbgUri"
        Me.dbgUri.RowHeaderWidth = 20
        Me.dbgUri.Size = New System.Drawing.Size(984, 304)
        Me.dbgUri.TabIndex = 1
        '
        'lstMei
        '
        Me.lstMei.ItemHeight = 12
        Me.lstMei.Location = New System.Drawing.Point(824, 40)
        Me.lstMei.Name = "lstMei"
        Me.lstMei.Size = New System.Drawing.Size(152, 268)
        Me.lstMei.Sorted = True
        Me.lstMei.TabIndex = 2
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMenuTriHistory, Me.MenuItem5, Me.mnuMenuExit})
        Me.MenuItem1.Text = "ﾒﾆｭｰ(&M)"
        '
        'mnuMenuTriHistory
        '
        Me.mnuMenuTriHistory.Index = 0
        Me.mnuMenuTriHistory.Text = "取引履歴(&T)"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "-"
        '
        'mnuMenuExit
        '
        Me.mnuMenuExit.Index = 2
        Me.mnuMenuExit.Text = "閉じる(&Q)"
        '
        'btnToriHistory
        '
        Me.btnToriHistory.Location = New System.Drawing.Point(912, 8)
        Me.btnToriHistory.Name = "btnToriHistory"
        Me.btnToriHistory.Size = New System.Drawing.Size(64, 24)
        Me.btnToriHistory.TabIndex = 3
        Me.btnToriHistory.Text = "取引履歴"
        '
        'frmInputBai
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(1000, 646)
        Me.Controls.Add(Me.btnToriHistory)
        Me.Controls.Add(Me.lstMei)
        Me.Controls.Add(Me.dbgUri)
        Me.Controls.Add(Me.dbgKai)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmInputBai"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "売買データ入力"
        CType(Me.dbgKai, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dbgUri, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
