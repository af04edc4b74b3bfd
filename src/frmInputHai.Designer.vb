Partial Class frmInputHai
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenuExit As System.Windows.Forms.MenuItem
    Friend WithEvents dbgJouZei As System.Windows.Forms.DataGrid
    Friend WithEvents cboMeiSel As System.Windows.Forms.ComboBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents txt損益計 As System.Windows.Forms.TextBox

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmInputHai))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuMenuExit = New System.Windows.Forms.MenuItem
        Me.dbgJouZei = New System.Windows.Forms.DataGrid
        Me.cboMeiSel = New System.Windows.Forms.ComboBox
        Me.btnDelete = New System.Windows.Forms.Button
        Me.txt損益計 = New System.Windows.Forms.TextBox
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
        Me.dbgJouZei.Location = New System.Drawing.Point(8, 40)
        Me.dbgJouZei.Name = "dbgJouZei"
        Me.dbgJouZei.Size = New System.Drawing.Size(936, 576)
        Me.dbgJouZei.TabIndex = 0
        '
        'cboMeiSel
        '
        Me.cboMeiSel.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboMeiSel.Location = New System.Drawing.Point(16, 8)
        Me.cboMeiSel.MaxDropDownItems = 20
        Me.cboMeiSel.Name = "cboMeiSel"
        Me.cboMeiSel.Size = New System.Drawing.Size(184, 24)
        Me.cboMeiSel.TabIndex = 1
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnDelete.Location = New System.Drawing.Point(448, 8)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(80, 24)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "行削除"
        Me.btnDelete.Visible = False
        '
        'txt損益計
        '
        Me.txt損益計.BackColor = System.Drawing.Color.FromArgb(CType(CType(210, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txt損益計.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt損益計.Location = New System.Drawing.Point(608, 616)
        Me.txt損益計.Name = "txt損益計"
        Me.txt損益計.ReadOnly = True
        Me.txt損益計.TabIndex = 8
        Me.txt損益計.TabStop = False
        Me.txt損益計.Text = ""
        Me.txt損益計.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'frmInputHai
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(952, 646)
        Me.Controls.Add(Me.txt損益計)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.cboMeiSel)
        Me.Controls.Add(Me.dbgJouZei)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmInputHai"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "配当金データ入力"
        CType(Me.dbgJouZei, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
