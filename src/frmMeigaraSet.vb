' Lets the user edit a master table of codes, names and kana names in a DataGrid and saves the
' edits to the database when the form closes. Load builds one OleDb data adapter with select,
' delete, insert and update commands, fills a DataSet table keyed on the code column, styles the
' grid and binds it. A ColumnChanging handler on that table rejects a code already held by another
' row. Closed commits or cancels the grid's pending edit, sends every pending row change through
' the adapter, then disposes the adapter, commands and DataSet. Keyboard handling turns Enter into
' Tab and asks for confirmation before a selected row is deleted.
Option Explicit On 

Imports system.windows.forms
Imports System.Data.OleDb

#Region "銘柄マスタの編集"

Public Class frmMeigaraSet
    Inherits System.Windows.Forms.Form

#Region "Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

#End Region

#Region "フィールドの宣言"

    'データセット用のデータアダプター作成
    Dim conn As OleDbConnection
    ''' <summary>
    ''' Built in Load and used again in Closed, so the four commands and their parameter lists must
    ''' live for the whole life of the form.
    ''' </summary>
    Dim dadpt As OleDbDataAdapter
    Dim selectcmd As OleDbCommand
    Dim deletecmd As OleDbCommand
    Dim insertcmd As OleDbCommand
    Dim updatecmd As OleDbCommand

    ''' <summary>
    ''' Holds the single table that the grid is bound to. All edits stay here until Closed calls
    ''' dadpt.Update.
    ''' </summary>
    Dim JyoSet As DataSet               'データセットの定義
    ''' <summary>
    ''' Scratch reference that is reused for every parameter built in Load.
    ''' </summary>
    Dim prm As OleDbParameter           'パラメータの定義
    Dim JyoDv As DataView               'データビュー
    Dim dtTable As DataTable            'データテーブル

#End Region

#Region "フォームイベント"

    'フォームロード（画面の初期設定）
    Private Sub frmMeigaraSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any failure while building or filling is shown to the user, then thrown again.
        Try
            Dim strSQL As String

            'SQLデータベースのデータを取得するADO.NETのコード
            '（データセットを利用してプログラムで読み込んだデータを操作）

            'データベース接続
            conn = clsAccessData.getSqlConn()
            'データアダプタのインスタンスを生成
            dadpt = New OleDbDataAdapter
            'SELECTコマンドを作成
            strSQL = "SELECT 銘柄マスタ.* FROM 銘柄マスタ;"
            selectcmd = New OleDbCommand(strSQL, conn)
            selectcmd.CommandTimeout = 15
            dadpt.SelectCommand = selectcmd

            'DELETEコマンドを作成
            strSQL = "DELETE FROM [銘柄マスタ] "
            ' OleDb binds "?" placeholders by position, not by name. This WHERE clause therefore
            ' needs five parameters in this order: code, name, name, kana, kana. Each nullable
            ' column is tested twice so a row whose original value was NULL still matches. For
            ' example, with an original name of NULL, "銘柄名 = NULL" is never true, but "? IS NULL
            ' AND 銘柄名 IS NULL" is true.
            strSQL = strSQL + "WHERE (銘柄コード =?) AND (銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND "
            strSQL = strSQL + "(銘柄名カナ =? OR ? IS NULL AND 銘柄名カナ IS NULL);"
            deletecmd = New OleDbCommand(strSQL, conn)
            deletecmd.CommandTimeout = 15
            dadpt.DeleteCommand = deletecmd

            'パラメータの設定
            prm = New OleDbParameter
            ' ParameterName is only a label; the order in which parameters are added is what
            ' matches them to the "?" marks.
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            ' Original values are the ones loaded from the database. If another user has changed
            ' the row since then, the delete touches zero rows and the adapter raises a
            ' DBConcurrencyException.
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            ' Second copy of the original name, for the "? IS NULL" test in the same clause.
            prm.ParameterName = "Original_銘柄名1"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名カナ"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名カナ1"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            'INSERTコマンドの作成
            strSQL = "INSERT INTO 銘柄マスタ "
            ' The three Current-version parameters added below must stay in this column order.
            strSQL = strSQL + "([銘柄コード], [銘柄名], [銘柄名カナ]) "
            strSQL = strSQL + "VALUES(?,?,?);"
            insertcmd = New OleDbCommand(strSQL, conn)
            insertcmd.CommandTimeout = 15
            dadpt.InsertCommand = insertcmd

            prm = New OleDbParameter
            prm.ParameterName = "銘柄コード"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "銘柄名"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "銘柄名カナ"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            'UPDATEコマンドの作成
            strSQL = "UPDATE 銘柄マスタ "
            ' Eight positional parameters: the three SET values from the Current version, then the
            ' five original WHERE values in the same order as the delete. Because the WHERE clause
            ' uses the original code, a row whose code was edited is still located.
            strSQL = strSQL + "SET 銘柄コード =?, 銘柄名 =?, 銘柄名カナ =? "
            strSQL = strSQL + "WHERE (銘柄コード =?) AND (銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND "
            strSQL = strSQL + "(銘柄名カナ =? OR ? IS NULL AND 銘柄名カナ IS NULL);"
            updatecmd = New OleDbCommand(strSQL, conn)
            updatecmd.CommandTimeout = 15
            dadpt.UpdateCommand = updatecmd

            prm = New OleDbParameter
            prm.ParameterName = "銘柄コード"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "銘柄名"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "銘柄名カナ"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名1"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名カナ"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名カナ1"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            'データセットを作成
            JyoSet = New DataSet

            'DataSetを取得する場合、事前に対象のテーブルを作成した上で取得するようにした。
            'テーブルの追加
            dtTable = JyoSet.Tables.Add("銘柄マスタ")

            'テーブルのフィールドオブジェクトの設定（銘柄コードをユニークとする）
            Dim dtColumn As DataColumn
            ' Only the key column is declared up front; Fill adds the name and kana columns from
            ' the query. The primary key lets ColumnChanging use Rows.Find, and it makes the table
            ' itself refuse duplicate codes.
            dtColumn = dtTable.Columns.Add("銘柄コード", Type.GetType("System.String"))

            'テーブルにプライマリキーを設定
            dtTable.PrimaryKey = New DataColumn() {dtColumn}

            'DataSetにデータアダプタのデータを設定
            dadpt.Fill(JyoSet, "銘柄マスタ")

            'グリッドのスタイル設定
            Set_DataGridTableStyle()

            'DataGridとデータセットをバインドする
            dbgJouZei.SetDataBinding(JyoSet, "銘柄マスタ")

            'イベント追加(行追加時の重複チェック)
            AddHandler JyoSet.Tables("銘柄マスタ").ColumnChanging, _
                                        AddressOf JyoSet_ColumnChanging

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Wrapping the error in a plain Exception keeps only its text, not its original type.
            Throw New Exception(ex.ToString)
        Finally
            ' Fill opens and closes the connection as needed. Closing here makes sure it is not
            ' left open after a failure; the commands keep their reference to it for Closed.
            If Not conn Is Nothing Then
                conn.Close()
            End If
        End Try

    End Sub

    'フォームクロースと同時に更新を行う。
    Private Sub frmMeigaraSet_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        Try
            ' Row number of the grid's current cell when the form closes.
            Dim currow As Long

            'データグリッドのカレント列(データ行を選択した場合のみ更新を行うため)
            currow = dbgJouZei.CurrentCell.RowNumber

            ' Column 0 is the code. A row still being edited with no code is cancelled so it never
            ' reaches the table. Otherwise the edit is committed so it is included in Update.
            If Not IsDBNull(dbgJouZei.Item(currow, 0)) Then
                'データソースを更新
                BindingContext(JyoSet, "銘柄マスタ").EndCurrentEdit()
            Else
                BindingContext(JyoSet, "銘柄マスタ").CancelCurrentEdit()
            End If

            'データベース更新
            conn = clsAccessData.getSqlConn
            ' Each Added, Modified or Deleted row runs the insert, update or delete command built
            ' in Load; unchanged rows are skipped. A concurrency conflict or a database error
            ' jumps to the Catch block.
            dadpt.Update(JyoSet, "銘柄マスタ")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            If Not conn Is Nothing Then
                conn.Close()
            End If

            ' The form is closed at this point, so nothing uses the adapter, commands or DataSet
            ' again.
            If Not dadpt Is Nothing Then
                dadpt.Dispose()
            End If

            If Not selectcmd Is Nothing Then
                selectcmd.Dispose()
            End If

            If Not deletecmd Is Nothing Then
                deletecmd.Dispose()
            End If

            If Not insertcmd Is Nothing Then
                insertcmd.Dispose()
            End If

            If Not updatecmd Is Nothing Then
                updatecmd.Dispose()
            End If

            If Not prm Is Nothing Then
                prm = Nothing
            End If

            If Not JyoSet Is Nothing Then
                JyoSet.Dispose()
            End If

            If Not JyoDv Is Nothing Then
                JyoDv.Dispose()
            End If
        End Try

    End Sub


    'グリッドのスタイル設定
    Private Sub Set_DataGridTableStyle()
        '項目データテーブルの設定
        Dim JyoDtBoolCol As MyColorColumn
        ' Reused for both column styles. It is set to Nothing after each one is added so that
        ' Finally does not dispose a style the grid now holds.
        Dim JyoDtTextCol As DataGridTextBoxColumn
        'グリッドのフォームを作成
        Dim JyoDgTableStyle As New DataGridTableStyle

        Try
            'グリッドのフォームを設定
            JyoDgTableStyle.MappingName = "銘柄マスタ"
            JyoDgTableStyle.HeaderBackColor = Color.FromArgb(153, 204, 204)
            JyoDgTableStyle.HeaderForeColor = Color.FromArgb(0, 0, 255)

            JyoDtTextCol = New DataGridTextBoxColumn
            ' MappingName has to match the DataTable column name exactly for the column to show
            ' data.
            JyoDtTextCol.MappingName = "銘柄コード"              '列名
            JyoDtTextCol.HeaderText = "銘柄ｺｰﾄﾞ"            'ヘッダー名
            JyoDtTextCol.Alignment = HorizontalAlignment.Center '表示位置(文字列：右寄せ、数字：左寄せ）
            JyoDtTextCol.Width = 80                             '列幅
            JyoDtTextCol.NullText = ""                          '日付のみnull表示
            JyoDgTableStyle.GridColumnStyles.Add(JyoDtTextCol)
            JyoDtTextCol = Nothing

            JyoDtTextCol = New DataGridTextBoxColumn
            JyoDtTextCol.MappingName = "銘柄名"                'データテーブル列名
            JyoDtTextCol.HeaderText = "銘柄名"                 'ヘッダー名
            JyoDtTextCol.Alignment = HorizontalAlignment.Left   '表示位置(文字列：右寄せ、数字：左寄せ）
            JyoDtTextCol.Width = 200                            '列幅
            JyoDtTextCol.NullText = ""                          '日付のみnull表示
            JyoDgTableStyle.GridColumnStyles.Add(JyoDtTextCol)
            JyoDtTextCol = Nothing

            'DbGridにスタイルマップを設定
            Me.dbgJouZei.TableStyles.Add(JyoDgTableStyle)
            ' The grid now holds the table style, so the reference is cleared to keep Finally from
            ' disposing it.
            JyoDgTableStyle = Nothing
            Me.dbgJouZei.CaptionBackColor = Color.FromArgb(153, 204, 204)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            If Not JyoDgTableStyle Is Nothing Then
                JyoDgTableStyle.Dispose()
            End If

            If Not JyoDtTextCol Is Nothing Then
                JyoDtTextCol.Dispose()
            End If

            If Not JyoDtBoolCol Is Nothing Then
                JyoDtBoolCol.Dispose()
            End If
        End Try

    End Sub

    'データグリッドのカレントセル属性変更
    Private Sub dbgJouZei_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                                Handles dbgJouZei.CurrentCellChanged
        ' Warns, without blocking the move, when the user enters column 1 or 2 of a row whose code
        ' cell is still empty.
        Try

            Dim currow As Long
            Dim curCol As Integer

            'データグリッドのカレント行、カレント列
            currow = dbgJouZei.CurrentCell.RowNumber
            curCol = dbgJouZei.CurrentCell.ColumnNumber

            Select Case curCol

                ' Columns are numbered from 0 in style order, so column 1 is the name.
                Case 1, 2

                    If IsDBNull(dbgJouZei.Item(currow, 0)) Then
                        MessageBox.Show("銘柄コードが未入力です。", "銘柄マスタ")
                    End If

                Case Else

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
        End Try

    End Sub

    '閉じるをクリック
    Private Sub mnuMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        Me.Close()
    End Sub

    '新規行ボタンをクリック
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click

        ' Moves the grid to the end of the table so the user can start typing a new row.
        Try

            'データセットに行があれば、フォーカスを設定
            If JyoSet.Tables("銘柄マスタ").Rows.Count Then

                'データグリッドにフォーカス設定
                dbgJouZei.Focus()
                'データグリッドのカレント行(データセット行に合わせるため-1)
                Me.BindingContext(JyoSet, "銘柄マスタ").Position() = JyoSet.Tables("銘柄マスタ").Rows.Count - 1
                'カーソルダウンキー操作（行追加）
                SendKeys.Send("{DOWN}")
                'ダウン後のカレントセル設定
                dbgJouZei.CurrentCell = New DataGridCell(JyoSet.Tables("銘柄マスタ").Rows.Count - 1, 0)

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally

        End Try

    End Sub

    '行追加時の重複対応
    Private Sub JyoSet_ColumnChanging(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

        'イベントハンドラーを使用して、一意キーの値の重複を避ける
        Dim befDt As Object = Nothing
        ' Runs before a new value is stored in the row, so throwing here stops the change.
        Dim aftDt As Object = Nothing

        '既存データと入力データを比較
        If e.Column.ColumnName.Equals("銘柄コード") Then

            Dim c_row As DataRow

            ' Value the column holds before this edit.
            befDt = e.Row.Item(e.Column)
            aftDt = e.ProposedValue

            '入力データと同一データを検索（同一データが存在すればエラーを返す）
            c_row = JyoSet.Tables("銘柄マスタ").Rows.Find(aftDt)

            ' A row found other than the one being edited already holds the proposed code.
            If Not IsNothing(c_row) AndAlso c_row IsNot e.Row Then
                MessageBox.Show("既に登録されています。", "銘柄マスタ")
                Throw New Exception()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs before the focused control sees a command key. Returning True swallows the key;
    ''' anything else goes on to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

        Dim ctrl As Control

        Select Case keyData

            '一般キー
            Case Keys.Enter

                'エンター→タブキー変換
                SendKeys.Send("{TAB}")
                Return True

            Case Keys.Delete

                '選択列が選択されている場合でかつコントロールがフォーカスされている場合は
                '確認メッセージ表示後、データのクリア
                ctrl = Me.ActiveControl
                ' Asks for confirmation only when the grid's current row is selected, such as by
                ' clicking its row header. Otherwise Delete passes through unchanged.
                If Not ctrl Is Nothing AndAlso Me.dbgJouZei.IsSelected(dbgJouZei.CurrentRowIndex) Then
                    Dim result As DialogResult

                    result = MessageBox.Show("削除してもよろしいいですか？", "確認", _
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                    ' Answering No swallows the key, so the row stays. Answering Yes passes Delete
                    ' on to the grid, which marks the row Deleted, and DeleteCommand removes it
                    ' from the database when the form closes.
                    If result = DialogResult.No Then
                        Return True
                    End If
                End If
        End Select
        ' Assigning to the function name returns the base class result for every key not swallowed
        ' above.
        ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)

    End Function

#End Region

End Class

#End Region
