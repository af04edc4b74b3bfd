' A Windows Forms screen reads every row of the 税区分マスタ table over OleDb, shows the rows in a
' DataGrid and writes edits back when the form closes. The Load handler builds the select and
' update commands on a shared adapter, fills the DataSet, applies the grid style and binds a
' DataView that blocks adding and deleting rows. The Closed handler commits the pending cell edit,
' runs the adapter's Update and then disposes the adapter, commands, DataSet and view. The
' handlers share these objects through the fields, so Closed works only on what Load created. The
' Enter key is turned into Tab so it moves between cells.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Partial Public Class frmJouZeiSet

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    'OleDb関連
    Private conn As OleDb.OleDbConnection
    ''' <summary>
    ''' Holds both commands between Load and Closed; no insert or delete command is set, matching
    ''' the view that forbids new and deleted rows.
    ''' </summary>
    Private dadpt As System.Data.OleDb.OleDbDataAdapter
    Private selectcmd As System.Data.OleDb.OleDbCommand
    Private updatecmd As System.Data.OleDb.OleDbCommand
    Private JyoSet As DataSet
    ''' <summary>
    ''' One variable reused for each parameter built in Load; after Load only the last parameter is
    ''' still referenced here.
    ''' </summary>
    Private prm As System.Data.OleDb.OleDbParameter
    Private JyoDv As DataView

    Private Sub frmJouZeiSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'DB接続の取得
            conn = clsAccessData.getSqlConn()

            '使用するデータアダプタ初期化
            dadpt = New OleDb.OleDbDataAdapter

            'SelectCommand 作成
            Dim str As String
            ' Fill names the result table through its second argument, so the table name here and
            ' in the style and view must agree.
            str = "SELECT 税区分マスタ.* FROM 税区分マスタ;"
            selectcmd = New OleDb.OleDbCommand(str, conn)

            'データアダプタにコマンドを設定する
            selectcmd.CommandTimeout = 15
            dadpt.SelectCommand = selectcmd

            'UpdateCommand 作成
            str = "UPDATE 税区分マスタ "
            str = str & "SET 税区分マスタ.税区分 =?, 税区分マスタ.税区分名 =?, 税区分マスタ.適用年月日 =?,"
            str = str & "税区分マスタ.新税率 =?,"
            str = str & "税区分マスタ.旧税率 =? "
            ' Optimistic check: each nullable column must equal its original value, or the
            ' original and the stored value must both be null. If another user changed the row, no
            ' row matches, and Update raises a DBConcurrencyException for that row.
            str = str & "WHERE (税区分マスタ.税区分 =?) AND (税区分マスタ.税区分名 =? OR ? IS NULL AND 税区分マスタ.税区分名 IS NULL) AND "
            str = str & "(税区分マスタ.適用年月日 =? OR ? IS NULL AND 税区分マスタ.適用年月日 IS NULL) AND "
            str = str & "(税区分マスタ.新税率 =? OR ? IS NULL AND 税区分マスタ.新税率 IS NULL) AND "
            str = str & "(税区分マスタ.旧税率 =? OR ? IS NULL AND 税区分マスタ.旧税率 IS NULL);"
            ' OleDb binds "?" markers by position, not by name, so the 13 parameters below must be
            ' added in this order: 5 SET values, the original key, then two originals for each of
            ' the four other columns.
            updatecmd = New OleDb.OleDbCommand(str, conn)

            'データアダプタにコマンドを設定する
            updatecmd.CommandTimeout = 15
            dadpt.UpdateCommand = updatecmd

            'コマンドパラメータの設定
            prm = New System.Data.OleDb.OleDbParameter()
            ' Current-version parameters supply the edited values for the SET list.
            prm.ParameterName = "税区分"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "税区分"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "税区分名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "税区分名"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "適用年月日"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "適用年月日"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "新税率"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "新税率"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "旧税率"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "旧税率"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            ' Original-version parameters supply the values the row had when it was loaded, so the
            ' WHERE clause finds the unchanged database row.
            prm.ParameterName = "Original_税区分"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "税区分"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_税区分名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "税区分名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            ' The same original value is bound a second time because the "? IS NULL" test in the
            ' same pair is a separate positional marker; the other "1" parameters follow this
            ' pattern.
            prm.ParameterName = "Original_税区分名1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "税区分名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_適用年月日"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "適用年月日"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_適用年月日1"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "適用年月日"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_新税率"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "新税率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_新税率1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "新税率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_旧税率"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "旧税率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_旧税率1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "旧税率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            'パラメータの追加
            dadpt.UpdateCommand.Parameters.Add(prm)

            'データセットの作成
            JyoSet = New DataSet
            ' Creating the named table first lets Fill load its columns and rows into this table.
            JyoSet.Tables.Add("税区分マスタ")
            dadpt.Fill(JyoSet, "税区分マスタ")

            'DataGridTableStyleオブジェクトのプロパティを設定
            Call Set_DataGridTableStyle()

            'データビューの作成
            JyoDv = New DataView
            JyoDv.Table = JyoSet.Tables("税区分マスタ")
            ' With adding and deleting blocked, every change reaching Update is a modified row,
            ' which is all the UPDATE command handles.
            JyoDv.AllowNew = False
            JyoDv.AllowDelete = False

            dbgJouZei.DataSource = JyoDv
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' The new exception carries the full text of the original one, including its stack, as
            ' its message, after the user has seen the short message.
            Throw New Exception(ex.ToString)
        Finally
            ' Runs whether or not loading failed.
            If Not (conn Is Nothing) Then
                conn.Close()
            End If
        End Try

    End Sub

    Private Sub frmJouZeiSet_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            ' The grid's current row number is used as an index into the DataView that the grid is
            ' bound to.
            Dim curRNo As Long

            With dbgJouZei
                curRNo = .CurrentCell.RowNumber
            End With

            'データビューの指定行の編集を確定
            JyoDv.Item(curRNo).EndEdit()

            'DB接続の取得
            conn = clsAccessData.getSqlConn()

            ' Sends one UPDATE for each modified row, with the current and original values mapped
            ' through the parameters' SourceVersion.
            dadpt.Update(JyoSet, "税区分マスタ")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            If Not (conn Is Nothing) Then
                conn.Close()
            End If
            ' These disposals run in Finally, so they also happen when the update fails.
            If Not (dadpt Is Nothing) Then
                dadpt.Dispose()
            End If
            If Not (selectcmd Is Nothing) Then
                selectcmd.Dispose()
            End If
            If Not (updatecmd Is Nothing) Then
                updatecmd.Dispose()
            End If
            If Not (prm Is Nothing) Then
                prm = Nothing
            End If
            If Not (JyoSet Is Nothing) Then
                JyoSet.Dispose()
            End If
            If Not (JyoDv Is Nothing) Then
                JyoDv.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds a grid style that applies only while its MappingName matches the bound table's name;
    ''' each column style is tied to a DataTable column by MappingName.
    ''' </summary>
    Private Sub Set_DataGridTableStyle()

        Dim ts As New DataGridTableStyle()
        Dim Col1 As MyColorColumn
        Dim tb As DataGridTextBoxColumn

        Try

            'DataGridTableStyleオブジェクトのプロパティを設定
            With ts
                .MappingName = "税区分マスタ"
                .HeaderBackColor = Color.FromArgb(153, 204, 204)
                .HeaderForeColor = Color.FromArgb(0, 0, 255)
                'テキストボックス列（税区分）を作成
                'MappingNameにバインドする列を設定
                tb = New DataGridTextBoxColumn
                With tb
                    .MappingName = "税区分"
                    .HeaderText = "税区分"
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Left
                    ' Width 0 hides the key column from the user, but its values stay in the table
                    ' and still feed the update parameters.
                    .Width = 0
                    ' With Option Strict Off the number 0 becomes the text "0", which the grid
                    ' shows for a null value.
                    .NullText = 0
                End With
                ts.GridColumnStyles.Add(tb)
                tb = Nothing

                'テキストボックス列（税区分名）を作成
                'MappingNameにバインドする列を設定
                tb = New DataGridTextBoxColumn
                With tb
                    .MappingName = "税区分名"
                    .HeaderText = "税区分名"
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Left
                    .Width = 140
                    .NullText = ""
                End With
                ts.GridColumnStyles.Add(tb)
                tb = Nothing

                'テキストボックス列（適用年月日）を作成
                'MappingNameにバインドする列を設定
                'Formatに表示フォーマットを設定
                tb = New DataGridTextBoxColumn
                With tb
                    .MappingName = "適用年月日"
                    .HeaderText = "適用年月日"
                    ' The backslashes make 年, 月 and 日 literal characters, so a date shows as a
                    ' four-digit year, 年, a two-digit month, 月, a two-digit day and 日.
                    .Format = "yyyy\年MM\月dd\日"
                    .Alignment = HorizontalAlignment.Center
                    .Width = 120
                    .NullText = ""
                End With
                ts.GridColumnStyles.Add(tb)
                tb = Nothing

                'テキストボックス列（新税率）を作成
                'MappingNameにバインドする列を設定
                tb = New DataGridTextBoxColumn
                With tb
                    .MappingName = "新税率"
                    .HeaderText = "新税率(%)"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 75
                    ' A null rate shows as "0" but stays null in the row unless the user edits it.
                    .NullText = 0
                End With
                ts.GridColumnStyles.Add(tb)
                tb = Nothing

                'テキストボックス列（旧税率）を作成
                'MappingNameにバインドする列を設定
                tb = New DataGridTextBoxColumn
                With tb
                    .MappingName = "旧税率"
                    .HeaderText = "旧税率(%)"
                    .Alignment = HorizontalAlignment.Right
                    .Width = 75
                    .NullText = 0
                End With
                ts.GridColumnStyles.Add(tb)
                tb = Nothing

            End With

            dbgJouZei.TableStyles.Add(ts)
            ' The style and each column are set to Nothing once added to the grid, so the Finally
            ' block disposes them only if an exception came before that point.
            ts = Nothing

            ' The caption uses the same color as the column headers.
            dbgJouZei.CaptionBackColor = Color.FromArgb(153, 204, 204)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            If Not (ts Is Nothing) Then
                ts.Dispose()
            End If
            If Not (tb Is Nothing) Then
                tb.Dispose()
            End If
            If Not (Col1 Is Nothing) Then
                Col1.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Closing the form raises the Closed event, which saves the edits.
    ''' </summary>
    Private Sub mnuMenuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        'フォームを閉じて終了
        Close()
    End Sub

    ''' <summary>
    ''' Only a plain Enter press matches this case; a key combined with a modifier such as Shift has
    ''' other key data and goes to the default handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case (keyData)
            Case Keys.Enter
                ' Sends a Tab keystroke and returns True so the Enter key itself is consumed,
                ' which makes Enter move the focus onward the way Tab does.
                System.Windows.Forms.SendKeys.Send("{TAB}")
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


End Class
