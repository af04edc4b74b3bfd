''' <summary>
''' The main menu and the program's start: one button for each screen that no other form opens,
''' each labelled with that screen's caption, and one that ends the program.
''' </summary>
Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        AddMenuButton("売買データ入力", GetType(frmInputBai))
        AddMenuButton("配当金データ入力", GetType(frmInputHai))
        AddMenuButton("日別損益集計", GetType(frmDayComp))
        AddMenuButton("月別損益集計", GetType(frmMonthComp))
        AddMenuButton("年別損益集計", GetType(frmYearComp))
        AddMenuButton("銘柄別損益集計", GetType(frmMeiComp))
        AddMenuButton("取引履歴", GetType(frmToriHistory))
        AddMenuButton("銘柄マスタ", GetType(frmMeigaraSet))
        AddMenuButton("配当金税率設定", GetType(frmHaiZeiSet))
        AddMenuButton("譲渡税率設定", GetType(frmJouZeiSet))
        AddMenuButton("システム情報", GetType(frmSysInfo))
        AddMenuButton("終了", Nothing)

        Me.ClientSize = New System.Drawing.Size(216, Me.Controls.Count * 32 + 8)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "株売買損益管理 for .NET"

    End Sub

    ''' <summary>
    ''' The program's start. An exception that a screen raises again after showing its message is shown,
    ''' and the program goes on.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()

        ' Without a handler Mono ends the program on such an exception, where Windows shows it and goes on.
        AddHandler Application.ThreadException, Sub(sender, e) MessageBox.Show(e.Exception.Message)
        Application.Run(New frmMain)

    End Sub

    Private Sub AddMenuButton(ByVal caption As String, ByVal screen As Type)

        Dim btn As New System.Windows.Forms.Button

        btn.Text = caption
        btn.Tag = screen
        btn.Location = New System.Drawing.Point(8, Me.Controls.Count * 32 + 8)
        btn.Size = New System.Drawing.Size(200, 26)
        AddHandler btn.Click, AddressOf btnMenu_Click
        Me.Controls.Add(btn)

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '試用モードチェック（解除キーの入力を求める）
        mdlCommon.FNC_試用モードチェック(True)

    End Sub

    ''' <summary>
    ''' Opens the screen of the button modeless; 取引履歴 opens for all securities.
    ''' </summary>
    Private Sub btnMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim frm As System.Windows.Forms.Form

        If sender.Tag Is Nothing Then
            Application.Exit()
            Exit Sub
        End If

        frm = CType(Activator.CreateInstance(CType(sender.Tag, Type)), System.Windows.Forms.Form)
        If TypeOf frm Is frmToriHistory Then
            CType(frm, frmToriHistory).plMeiCode = "0000"
        End If
        frm.Show()

    End Sub

End Class
