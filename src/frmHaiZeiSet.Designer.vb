Partial Class frmHaiZeiSet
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

    ' メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' Windows フォーム デザイナを使用して変更できます。  
    ' コード エディタを使って変更しないでください。
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuExit As System.Windows.Forms.MenuItem
    Friend WithEvents dbgJouZei As System.Windows.Forms.DataGrid
    '_______________________________________________________
    '
    ' Windows フォーム デザイナのサポートに必要なメソッドです。
    ' コード エディタを使用して、このメソッドを変更しないで
    ' ください。
    '_______________________________________________________
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmHaiZeiSet))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuMenuExit = New System.Windows.Forms.MenuItem
        Me.dbgJouZei = New System.Windows.Forms.DataGrid
        CType(Me.dbgJouZei, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'dbgJouZei
        '
        Me.dbgJouZei.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dbgJouZei.CaptionVisible = False
        Me.dbgJouZei.DataMember = ""
        Me.dbgJouZei.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dbgJouZei.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dbgJouZei.Location = New System.Drawing.Point(8, 8)
        Me.dbgJouZei.Name = "dbgJouZei"
        Me.dbgJouZei.Size = New System.Drawing.Size(456, 200)
        Me.dbgJouZei.TabIndex = 0
        '
        'frmHaiZeiSet
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(472, 217)
        Me.Controls.Add(Me.dbgJouZei)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmHaiZeiSet"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "配当金税率設定"
        CType(Me.dbgJouZei, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
