' Lets the user edit the dividend tax-category table 税区分マスタ_配当金 in a grid. On load, a data adapter
' reads every row into a DataSet, and when the form closes the same adapter writes the edited rows
' back. The load handler builds both the SELECT and the parameterized UPDATE, so it must have run
' before the close handler calls Update. Set_DataGridTableStyle lays out the grid columns before
' the view is bound. Rows can be edited but not added or deleted, and Enter is turned into Tab so
' typing moves across cells.
Imports System.Data.OleDb
Public Class frmHaiZeiSet

    Public Sub New()
        MyBase.New()

        'Windows フォーム デザイナでは、この呼び出しが必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    '
    ' フォーム変数の宣言
    Private conn As OleDbConnection
    ''' <summary>
    ''' Shared by the load and close handlers: it is filled on load and used again on close to push
    ''' edits back.
    ''' </summary>
    Private dadpt As OleDbDataAdapter
    Private selectcmd As OleDbCommand
    Private updatecmd As OleDbCommand
    Private JyoSet As Data.DataSet
    ''' <summary>
    ''' Scratch variable reused while building each parameter, so afterwards it holds only the last
    ''' one added.
    ''' </summary>
    Private prm As OleDbParameter
    Private JyoDv As Data.DataView

    Private Sub frmHaiZeiSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' データベースコネクションオブジェクトをインスタンス化
            conn = clsAccessData.getSqlConn
            dadpt = New OleDbDataAdapter
            '
            ' データ選択コマンド作成
            Dim Sql As String
            Sql = "SELECT 税区分マスタ_配当金.* FROM 税区分マスタ_配当金;"
            selectcmd = New OleDbCommand(Sql, conn)
            selectcmd.CommandTimeout = 15
            dadpt.SelectCommand = selectcmd
            ' The WHERE clause matches a row only if every column still holds the value first
            ' read, so a row changed elsewhere since loading updates nothing and the adapter
            ' raises a concurrency error. For nullable columns, "col = ? OR ? IS NULL AND col IS
            ' NULL" lets a null original value match a null column, because null = null is never
            ' true in SQL.
            Sql = "UPDATE 税区分マスタ_配当金 "
            Sql += "SET 税区分マスタ_配当金.税区分 =?, 税区分マスタ_配当金.税区分名 =?, 税区分マスタ_配当金.適用年月日 =?,"
            Sql += "税区分マスタ_配当金.新税率 =?,"
            Sql += "税区分マスタ_配当金.旧税率 =? "
            Sql += "WHERE (税区分マスタ_配当金.税区分 =?) AND (税区分マスタ_配当金.税区分名 =? OR ? IS NULL AND 税区分マスタ_配当金.税区分名 IS NULL) AND "
            Sql += "(税区分マスタ_配当金.適用年月日 =? OR ? IS NULL AND 税区分マスタ_配当金.適用年月日 IS NULL) AND "
            Sql += "(税区分マスタ_配当金.新税率 =? OR ? IS NULL AND 税区分マスタ_配当金.新税率 IS NULL) AND "
            Sql += "(税区分マスタ_配当金.旧税率 =? OR ? IS NULL AND 税区分マスタ_配当金.旧税率 IS NULL);"
            updatecmd = New OleDbCommand(Sql, conn)
            updatecmd.CommandTimeout = 15
            dadpt.UpdateCommand = updatecmd
            ' OleDb parameters are positional: each ? takes the parameter at the same index, so
            ' the Add calls must follow the order of the placeholders in the SQL text, and the
            ' names are only labels. These first five carry the edited (Current) values for SET.
            prm = New OleDbParameter
            prm.ParameterName = "税区分"
            prm.OleDbType = OleDbType.Integer
            prm.SourceColumn = "税区分"
            prm.SourceVersion = Data.DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "税区分名"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "税区分名"
            prm.SourceVersion = Data.DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "適用年月日"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "適用年月日"
            prm.SourceVersion = Data.DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "新税率"
            prm.OleDbType = OleDbType.Single
            prm.SourceColumn = "新税率"
            prm.SourceVersion = Data.DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "旧税率"
            prm.OleDbType = OleDbType.Single
            prm.SourceColumn = "旧税率"
            prm.SourceVersion = Data.DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)
            ' parameters for where clause
            prm = New OleDbParameter
            ' WHERE parameters use the Original version, the value as read by Fill. The key column
            ' appears once, and each nullable column appears twice, once for the equality test and
            ' once for its IS NULL test.
            prm.ParameterName = "Original_税区分"
            prm.OleDbType = OleDbType.Integer
            prm.SourceColumn = "税区分"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "Original_税区分名"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "税区分名"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            ' Second copy of the original name, which fills the "? IS NULL" placeholder that
            ' follows the equality test.
            prm.ParameterName = "Original_税区分名1"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "税区分名"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "Original_適用年月日"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "適用年月日"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "Original_適用年月日1"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "適用年月日"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "Original_新税率"
            prm.OleDbType = OleDbType.Single
            prm.SourceColumn = "新税率"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "Original_新税率1"
            prm.OleDbType = OleDbType.Single
            prm.SourceColumn = "新税率"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "Original_旧税率"
            prm.OleDbType = OleDbType.Single
            prm.SourceColumn = "旧税率"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            prm = New OleDbParameter
            prm.ParameterName = "Original_旧税率1"
            prm.OleDbType = OleDbType.Single
            prm.SourceColumn = "旧税率"
            prm.SourceVersion = Data.DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)
            JyoSet = New Data.DataSet
            '
            ' データセットオブジェクト生成（テーブル名：税区分マスタ_配当金）
            JyoSet.Tables.Add("税区分マスタ_配当金")
            '
            ' データセットに税区分マスタ_配当金テーブルを作成
            dadpt.Fill(JyoSet, "税区分マスタ_配当金")
            ' The style must be added before binding, and its MappingName must equal the table
            ' name for the grid to apply it.
            Set_DataGridTableStyle()
            JyoDv = New Data.DataView
            JyoDv.Table = JyoSet.Tables("税区分マスタ_配当金")
            ' Only edits reach the database, since the adapter has no insert or delete command to
            ' handle new or removed rows.
            JyoDv.AllowNew = False
            JyoDv.AllowDelete = False
            dbgJouZei.DataSource = JyoDv
        Catch excpt As Exception
            ' The message is shown first, then the error is rethrown carrying the original
            ' exception's full text, so the caller still sees the failure.
            MessageBox.Show(excpt.Message)
            Throw New Exception(excpt.ToString)
        Finally
            If Not conn Is Nothing Then
                conn.Close()
            End If
        End Try
    End Sub

    Private Sub frmHaiZeiSet_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            Dim pos As Long
            ' A value typed into the current cell is not in the DataSet until its row edit ends.
            ' The grid is bound to the view, so the grid's row number picks the same row in JyoDv,
            ' and EndEdit commits it so Update can see the change.
            pos = dbgJouZei.CurrentCell.RowNumber
            JyoDv.Item(CInt(pos)).EndEdit()
            '更新
            conn = clsAccessData.getSqlConn
            ' Update runs the update command once for each row whose state is Modified; if nothing
            ' was edited, no SQL is sent.
            dadpt.Update(JyoSet, "税区分マスタ_配当金")
        Catch excpt As Exception
            MessageBox.Show(excpt.Message)
            Throw New Exception(excpt.ToString)
        Finally
            If Not conn Is Nothing Then
                conn.Close()
            End If
            ' Everything is released whether or not the update succeeded, since the form is
            ' already closed.
            If Not dadpt Is Nothing Then
                dadpt.Dispose()
            End If
            If Not selectcmd Is Nothing Then
                selectcmd.Dispose()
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
    Private Sub Set_DataGridTableStyle()
        Dim gridColumn As MyColorColumn
        Dim gridColumn1 As System.Windows.Forms.DataGridTextBoxColumn
        Dim gridTableStyle As New DataGridTableStyle
        Try
            ' Table styles apply only to a table whose name matches, so this must equal the table
            ' name used in Fill.
            gridTableStyle.MappingName = "税区分マスタ_配当金"
            gridTableStyle.HeaderBackColor = Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
            gridTableStyle.HeaderForeColor = Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
            '
            gridColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
            gridColumn1.MappingName = "税区分"
            gridColumn1.HeaderText = "税区分"
            gridColumn1.Alignment = HorizontalAlignment.Left
            ' Width 0 hides the key column in the grid while keeping it in the table, so the
            ' UPDATE still gets its current and original values.
            gridColumn1.Width = 0
            gridColumn1.NullText = CType(0, String)
            gridTableStyle.GridColumnStyles.Add(gridColumn1)
            ' Cleared after each add so that the Finally block disposes only a column that never
            ' reached the style.
            gridColumn1 = Nothing
            '
            gridColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
            gridColumn1.MappingName = "税区分名"
            gridColumn1.HeaderText = "税区分名"
            gridColumn1.Alignment = HorizontalAlignment.Left
            gridColumn1.Width = 140
            gridColumn1.NullText = ""
            gridTableStyle.GridColumnStyles.Add(gridColumn1)
            gridColumn1 = Nothing
            '
            gridColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
            gridColumn1.MappingName = "適用年月日"
            gridColumn1.HeaderText = "適用年月日"
            ' The backslashes make 年, 月 and 日 literal text, so 1 April 2004 displays as
            ' 2004年04月01日.
            gridColumn1.Format = "yyyy\年MM\月dd\日"
            gridColumn1.Alignment = HorizontalAlignment.Center
            gridColumn1.Width = 120
            gridColumn1.NullText = ""
            gridTableStyle.GridColumnStyles.Add(gridColumn1)
            gridColumn1 = Nothing
            '
            gridColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
            gridColumn1.MappingName = "新税率"
            gridColumn1.HeaderText = "新税率(%)"
            gridColumn1.Alignment = HorizontalAlignment.Right
            gridColumn1.Width = 75
            ' A null rate displays as 0 rather than blank.
            gridColumn1.NullText = CType(0, String)
            gridTableStyle.GridColumnStyles.Add(gridColumn1)
            gridColumn1 = Nothing
            '
            gridColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
            gridColumn1.MappingName = "旧税率"
            gridColumn1.HeaderText = "旧税率(%)"
            gridColumn1.Alignment = HorizontalAlignment.Right
            gridColumn1.Width = 75
            gridColumn1.NullText = CType(0, String)
            gridTableStyle.GridColumnStyles.Add(gridColumn1)
            gridColumn1 = Nothing
            '
            dbgJouZei.TableStyles.Add(gridTableStyle)
            ' Cleared once the grid holds the style so that Finally does not dispose it; the style
            ' is disposed only if an error stops the method before this point.
            gridTableStyle = Nothing
            ' Uses the same color as the column headers.
            dbgJouZei.CaptionBackColor = Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Catch excpt As Exception
            MessageBox.Show(excpt.Message)
            Throw New Exception(excpt.ToString)
        Finally
            If Not gridTableStyle Is Nothing Then
                gridTableStyle.Dispose()
            End If
            If Not gridColumn1 Is Nothing Then
                gridColumn1.Dispose()
            End If
            If Not gridColumn Is Nothing Then
                gridColumn.Dispose()
            End If
        End Try
    End Sub

    Private Sub mnuMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Enter
                ' Enter is sent on as Tab, so it moves to the next cell or control instead of
                ' getting the grid's own Enter handling. Returning True marks the key as handled,
                ' so it is not processed again.
                SendKeys.Send("{TAB}")
                '
                ProcessCmdKey = True
                '
            Case Else
                ' Every other key follows the normal form handling.
                ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function
End Class
