' Provides a settings form that loads three on/off flags from the first row of the システム table into
' checkboxes and writes them back with an UPDATE when the form closes. It also hides the trial
' label and unlock button, either at load when FNC_試用モードチェック returns 0 or after the unlock dialog
' sets the shared Password_Chk to 1. Every handler shows an error's message, then rethrows it
' wrapped in a new Exception.
Option Strict On
Option Explicit On 

Public Class frmSysInfo

    Public Sub New()
        MyBase.New()

        'Windows フォーム デザイナ サポートに必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Private Sub frmSysInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '========================================================================
        ' 処 理 名：フォームロード
        ' 関 数 名：frmSysInfo_Load
        ' 引    数：無し
        ' 戻 り 値：無し
        ' 処理説明：
        ' 備    考：
        '------------------------------------------------------------------------
        ' 作    成：2006/09/01
        ' 変 更 履 歴：
        '------------------------------------------------------------------------
        Dim strSql As String
        ' Starts as Nothing so the Finally block can tell whether the query ever returned a
        ' DataSet.
        Dim rsA As DataSet = Nothing

        Try
            '------------------------------------------------------------------
            'ロード処理を記述
            '------------------------------------------------------------------
            If FNC_試用モードチェック(False) = 0 Then
                lbl試用版.Visible = False        '試用版かどうかのチェック
                btn解除キー.Visible = False      '解除キーボタン使用不可
            End If

            ' The column positions of システム.* decide which field feeds each checkbox below.
            strSql = "SELECT " _
                   & "システム.* " _
                   & "FROM システム;"
            rsA = clsAccessData.selectBySQL(strSql, "システム")

            ' Columns 1 to 3 map to the three checkboxes and column 0 is skipped. If the table has
            ' no rows, Rows(0) throws, and the Catch shows the message and rethrows.
            chk譲渡税.Checked = CBool(rsA.Tables("システム").Rows(0).Item(1))
            chk配当金税.Checked = CBool(rsA.Tables("システム").Rows(0).Item(2))
            chk訂正可否.Checked = CBool(rsA.Tables("システム").Rows(0).Item(3))

        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            ' The new exception carries the original's full ToString text as its message, so the
            ' caller loses the original exception type.
            Throw New Exception(oExcept.ToString)
        Finally
            If rsA IsNot Nothing Then rsA.Dispose()
        End Try
    End Sub

    Private Sub frmSysInfo_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        '========================================================================
        ' 処 理 名：フォームクローズ
        ' 関 数 名：frmSysInfo_Closed
        ' 引    数：無し
        ' 戻 り 値：無し
        ' 処理説明：
        ' 備    考：
        '------------------------------------------------------------------------
        ' 作    成：2006/09/01
        ' 変 更 履 歴：
        '------------------------------------------------------------------------
        Dim strSql As String

        Try
            '------------------------------------------------------------------
            'UnLoad処理を記述
            '------------------------------------------------------------------
            strSql = "UPDATE システム  "
            ' Each Boolean is concatenated as its text form, True or False, straight into the SQL.
            ' The statement has no WHERE clause, so every row of システム gets these values.
            strSql = strSql & "SET システム.譲渡税の自動計算 = " & chk譲渡税.Checked & ", " & _
                                     "システム.配当金税の自動計算 = " & chk配当金税.Checked & ","
            strSql = strSql & "システム.訂正可否 = " & chk訂正可否.Checked & ";"
            ' Runs on every close, including a close started from the menu, so the checkbox states
            ' are saved without a separate save action.
            Call clsAccessData.executeBySQL(strSql)

        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw New Exception(oExcept.ToString)
        Finally

        End Try
    End Sub

    Private Sub btn解除キー_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn解除キー.Click
        '========================================================================
        ' 処 理 名：コードチェック
        ' 関 数 名：btn解除キー_Click
        ' 引    数：無し
        ' 戻 り 値：無し
        ' 処理説明：
        ' 備    考：
        '------------------------------------------------------------------------
        ' 作    成：2006/08/29
        ' 変 更 履 歴：
        '------------------------------------------------------------------------
        Dim frm As New frmCodeChk

        Try
            '------------------------------------------------------------------
            ' OK = 1   NG = 0  にセット
            '------------------------------------------------------------------
            Password_Chk = 0

            '------------------------------------------------------------------
            ' コードチェックフォーム表示
            '------------------------------------------------------------------
            frm.Show()

            '------------------------------------------------------------------
            ' してコードのチェック（入力されるまでループ）
            '------------------------------------------------------------------
            Do
                ' Pumping messages lets the modeless code form take input while this handler
                ' waits. The loop ends only when code elsewhere sets Password_Chk to a nonzero
                ' value.
                Application.DoEvents()
            Loop Until Password_Chk <> 0

            '------------------------------------------------------------------
            ' コードチェックフォーム クローズ
            '------------------------------------------------------------------
            frm.Close()

            '------------------------------------------------------------------
            '正規コードの場合は試用ラベルを消す
            '------------------------------------------------------------------
            If Password_Chk = 1 Then
                ' Only the value 1 hides the trial controls, so any other nonzero result closes
                ' the dialog but leaves them shown.
                lbl試用版.Visible = False
                btn解除キー.Visible = False
            End If

        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw New Exception(oExcept.ToString)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Closing here raises the Closed event, which saves the three settings.
    ''' </summary>
    Private Sub mnuMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        '========================================================================
        ' 処 理 名：フォームを閉じる
        ' 関 数 名：mnuMenuExit_Click
        ' 引    数：無
        ' 戻 り 値：無
        ' 処理説明：
        ' 備    考：
        '------------------------------------------------------------------------
        ' 作    成：2006/08/29
        ' 変 更 履 歴：
        '------------------------------------------------------------------------
        Me.Close()
    End Sub
End Class
