Option Strict On
Option Explicit On 

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmToriHistory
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
    Friend WithEvents dbgToriHistory As System.Windows.Forms.DataGrid

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmToriHistory))
        Me.DsKabu1 = New dsKabu
        Me.dbgToriHistory = New System.Windows.Forms.DataGrid
        CType(Me.DsKabu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dbgToriHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DsKabu1
        '
        Me.DsKabu1.DataSetName = "dsKabu"
        Me.DsKabu1.Locale = New System.Globalization.CultureInfo("ja-JP")
        '
        'dbgToriHistory
        '
        Me.dbgToriHistory.DataMember = ""
        Me.dbgToriHistory.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dbgToriHistory.Location = New System.Drawing.Point(16, 24)
        Me.dbgToriHistory.Name = "dbgToriHistory"
        Me.dbgToriHistory.ReadOnly = True
        Me.dbgToriHistory.Size = New System.Drawing.Size(888, 576)
        Me.dbgToriHistory.TabIndex = 0
        ' Not focused on opening: Mono's DataGrid fails to enter an empty read-only grid.
        Me.dbgToriHistory.TabStop = False
        '
        'frmToriHistory
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(912, 614)
        Me.Controls.Add(Me.dbgToriHistory)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmToriHistory"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "取引履歴"
        CType(Me.DsKabu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dbgToriHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DsKabu1 As dsKabu

End Class
