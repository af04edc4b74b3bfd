''' <summary>
''' Holds a formatter that inserts slashes into compact numeric date strings, plus a trial-mode
''' gate. FNC_試用モードチェック treats the presence of column 銘柄名カナ in 銘柄マスタ as unlocked, and FNC_試用モード解除判定
''' creates that column when given the matching code. The check may open frmCodeChk and then waits
''' on the module-level Password_Chk until it becomes non-zero: 1 unlocks, and any other value gives
''' 2.
''' </summary>
Module mdlCommon
    '***************************************************************
    '日付の編集処理
    '
    '機能：引数で渡された日付を編集して返す
    'パラメータ：ByVal strDate :  String 文字列に変換した日付
    '戻り値：   String編集後の日付（/ 区切り形式）
    '引数が数字じゃないときはそのまま返す
    '***************************************************************
    Function DateStringConvert(ByVal strDate As String) As String
        ' The input is returned unchanged unless its length is 4, 6, 7 or 8 and the digit check
        ' passes. Each @ takes one character, so "12345678" becomes "1234/56/78".
        DateStringConvert = strDate
        Select Case Len(strDate)
            Case 4 'yymm
                If IsNumeric(strDate) Then
                    DateStringConvert = Format(strDate, "@@/@@")
                End If
            Case 6 'yymmdd
                If IsNumeric(strDate) Then
                    DateStringConvert = Format(strDate, "@@/@@/@@")
                End If
            Case 7 'yyymmdd
                ' Only the last six characters are checked, so a 7-character value with a
                ' non-digit first character is still formatted.
                If IsNumeric(Right(strDate, 6)) Then
                    DateStringConvert = Format(strDate, "@@@/@@/@@")
                End If
            Case 8 'yyyymmdd
                If IsNumeric(strDate) Then
                    DateStringConvert = Format(strDate, "@@@@/@@/@@")
                End If
        End Select
    End Function

    '***************************************************************
    '開発者用のパスワードチェックを行う。
    '***************************************************************
    Public Password_Chk As Byte

    Public Function FNC_試用モードチェック(ByVal pass As Boolean) As Byte

        On Error GoTo ERR_HANDL

        Dim sqlStr As String
        Dim ds As DataSet
        Dim r As DataRow

        '検索用SQLを作成
        sqlStr = "SELECT 銘柄マスタ.* " '取得する項目
        sqlStr = sqlStr + "FROM 銘柄マスタ;" 'それぞれの項目の値

        ds = clsAccessData.selectBySQL(sqlStr, "銘柄マスタ")
        r = ds.Tables("銘柄マスタ").Rows(0)
        ' From here, a missing 銘柄名カナ column makes the read fail and jumps to MIGRATION_S. An empty
        ' 銘柄マスタ fails earlier at Rows(0) and goes to ERR_HANDL, which shows the error and leaves
        ' the Byte result at 0.
        On Error GoTo MIGRATION_S
        If IsDBNull(r("銘柄名カナ")) Then
        End If

        FNC_試用モードチェック = 0 'リフォーマットが実施済
        Exit Function

MIGRATION_S:
        If Not ds Is Nothing Then
            ds.Dispose()
        End If
        FNC_試用モードチェック = 1 'リフォーマットが未施行
        'マイグレーション済みならば銘柄マスタに銘柄名カナは存在する

        sqlStr = "SELECT 売買データ.* " '取得する項目
        sqlStr = sqlStr + "FROM 売買データ;" 'それぞれの項目の値
        Dim dt As System.Data.DataTable

        ds = clsAccessData.selectBySQL(sqlStr, "売買データ")
        dt = ds.Tables("売買データ")

        Dim chk As Integer
        chk = dt.Rows.Count

        ' With 10 or fewer rows in 売買データ the result stays 1 and no prompt is shown.
        If chk <= 10 Then
            FNC_試用モードチェック = 1
            Exit Function
        End If

        Dim f As frmCodeChk
        If pass = True Then
            f = New frmCodeChk
            f.Show()
            ' DoEvents lets frmCodeChk run while waiting; the loop ends only once Password_Chk is
            ' non-zero.
            Do
                Application.DoEvents()
            Loop While Password_Chk = 0

            If Password_Chk = 1 Then
                FNC_試用モードチェック = 0
            Else
                FNC_試用モードチェック = 2
            End If
        Else
            FNC_試用モードチェック = 2
        End If

        If Not ds Is Nothing Then
            ds.Dispose()
        End If
        Exit Function
ERR_HANDL:
        Dim ErrNum As Integer
        ErrNum = Err.Number
        MsgBox(CStr(Err.Number) & ": " & Err.Description, MsgBoxStyle.Critical)

    End Function

    Public Function FNC_試用モード解除判定(ByVal code As String) As Boolean

        FNC_試用モード解除判定 = False
        ' Only an exact match adds the 銘柄名カナ column, which FNC_試用モードチェック later detects as the
        ' unlocked state.
        If code = "YOUR_UNLOCK_CODE" Then
            Dim sqlStr As String
            sqlStr = "ALTER TABLE 銘柄マスタ ADD 銘柄名カナ nvarchar(50)"
            clsAccessData.executeBySQL(sqlStr)
            FNC_試用モード解除判定 = True
        Else
            FNC_試用モード解除判定 = False
        End If

    End Function

End Module
