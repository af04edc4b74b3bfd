' Lets the user enter and edit dividend rows (配当金データ) in a data grid, kept in memory and written
' back to the database only when the form closes. Load builds a data adapter with hand-written
' SELECT, INSERT, UPDATE and DELETE commands, fills a one-table DataSet, binds a sorted DataView
' to the grid, fills the stock filter combo and reads the automatic-tax flag from the システム table.
' As cells are left or entered, handlers look up the stock name, compute the two taxes from a rate
' table and recompute the net amount (実益) and the running total. Every handler addresses grid
' cells by column index, so the column order set in Set_DataGridTableStyle is what holds them
' together. Closing the form ends the current edit, sends all pending changes through one adapter
' Update and then disposes the adapter, its commands and the DataSet.
Option Explicit
Imports System.Data.OleDb

''' <summary>
''' Besides its own events, the form answers two editing-text-box events that Set_DataGridTableStyle
''' attaches by hand, and it overrides key handling and child validation.
''' </summary>
Public Class frmInputHai
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#End Region


    ''' <summary>
    ''' Set from clsAccessData.getSqlConn in Load and again in the Closed handler; the four adapter
    ''' commands are built on the object assigned in Load.
    ''' </summary>
    Private conn As OleDbConnection
    ''' <summary>
    ''' Filled in Load and used for Update in the Closed handler; its four commands and their
    ''' parameters are all built once in Load.
    ''' </summary>
    Private dadpt As OleDbDataAdapter   '配当金データ
    Private selectcmd As OleDbCommand   '配当金データ
    Private deletecmd As OleDbCommand   '配当金データ
    Private insertcmd As OleDbCommand   '配当金データ
    Private updatecmd As OleDbCommand   '配当金データ
    ''' <summary>
    ''' Holds the single table 配当金データ, which Load creates itself so that 配当ID is an Int32 primary
    ''' key before any data is read.
    ''' </summary>
    Private JyoSet As DataSet                   '配当金データ
    ''' <summary>
    ''' A scratch reference reused for every parameter built in Load; each instance belongs to the
    ''' command it was added to.
    ''' </summary>
    Private prm As OleDbParameter               '配当金データ
    ''' <summary>
    ''' The view bound to the grid and replaced whenever the stock filter changes; grid row numbers
    ''' in every handler are positions in this view, sorted by 配当日 and then 配当ID.
    ''' </summary>
    Private JyoDv As DataView                   '配当金データ
    Private dtTable As DataTable                '配当金データ

    ''' <summary>
    ''' Copied from the first row of the システム table; it stays False when that table has no rows, and
    ''' then AutoTaxComp writes 0 to both taxes instead of computing them.
    ''' </summary>
    Private bZeiComp As Boolean

    ''' <summary>
    ''' Runs once when the form opens and must finish before any other handler, because they all use
    ''' the adapter, the DataSet and JyoDv set up here. Any failure is shown and then rethrown
    ''' wrapped with the full exception text, so the form does not come up half built.
    ''' </summary>
    Private Sub frmInputHai_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim rowNo As Long       'データテーブルアクセス作業域
        Dim drTable As DataRow
        Dim vRows As DataRow()
        Dim strSQL As String
        Dim MeiSet As DataSet
        Dim SysSet As DataSet

        Try

            ' The adapter's four commands are all built on this connection object; Fill and Update
            ' open and close it on their own when it is closed.
            conn = clsAccessData.getSqlConn()

            '******************************
            '**      DB定義
            '******************************
            dadpt = New OleDbDataAdapter

            'SELECTコマンドのプロパティ設定
            strSQL = "SELECT 配当金データ.* " & _
                        "FROM 配当金データ;"
            ' Reads every column of every row; no ORDER BY is needed because the grid shows rows
            ' in the DataView's sort order.
            selectcmd = New OleDbCommand(strSQL, conn)
            selectcmd.CommandTimeout = 15   'タイムアウト値に指定した秒数が経過すると
            '                               'コマンドは中止となる

            dadpt.SelectCommand = selectcmd

            'DELETEコマンドのプロパティ設定
            strSQL = "DELETE FROM [配当金データ] " & _
                        "WHERE (配当ID =?) AND (配当日 =? OR ? IS NULL AND 配当日 IS NULL) AND " & _
                        "(銘柄コード =? OR ? IS NULL AND 銘柄コード IS NULL) AND " & _
                        "(銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND " & _
                        "(配当金 =? OR ? IS NULL AND 配当金 IS NULL) AND " & _
                        "(所得税 =? OR ? IS NULL AND 所得税 IS NULL) AND " & _
                        "(住民税 =? OR ? IS NULL AND 住民税 IS NULL) AND " & _
                        "(実益 =? OR ? IS NULL AND 実益 IS NULL) AND " & _
                        "(メモ欄 =? OR ? IS NULL AND メモ欄 IS NULL);"
            ' Optimistic concurrency: the row is deleted only if every column still holds the
            ' value read at load time. Each nullable column appears twice in the WHERE, once in
            ' "col = ?" and once in "? IS NULL", so it takes two parameters. OLE DB binds ?
            ' placeholders by position, not by name, so the parameters below must be added in
            ' exactly the order of the ? marks: 配当ID, then each column twice, 17 in all. If no row
            ' matches, the adapter's Update raises a concurrency error.
            deletecmd = New OleDbCommand(strSQL, conn)
            deletecmd.CommandTimeout = 15   'タイムアウト値に指定した秒数が経過すると
            '                               'コマンドは中止となる

            dadpt.DeleteCommand = deletecmd

            'Set Parameter
            prm = New OleDbParameter
            ' 配当ID is the key and is never null, so it needs only one placeholder and one
            ' parameter.
            prm.ParameterName = "Original_配当ID"
            prm.OleDbType = OleDbType.Integer
            prm.SourceColumn = "配当ID"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_配当日"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "配当日"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            ' The second parameter for the same column feeds the "? IS NULL" placeholder; when the
            ' original value is null, both parameters carry DBNull and the IS NULL branch makes
            ' the row match.
            prm.ParameterName = "Original_配当日1"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "配当日"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄コード1"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄名1"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_配当金"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "配当金"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_配当金1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "配当金"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_所得税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_所得税1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_住民税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_住民税1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_実益"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "実益"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_実益1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "実益"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_メモ欄"
            ' Memo values are bound as wide (Unicode) text, while the stock code and name above
            ' are bound as VarChar; the same types are used again in the INSERT and UPDATE
            ' commands.
            prm.OleDbType = OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_メモ欄1"
            prm.OleDbType = OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.DeleteCommand.Parameters.Add(prm)

            'INSERTコマンドのプロパティ設定
            strSQL = "INSERT INTO 配当金データ " & _
                        "(配当日, [銘柄コード], 銘柄名, 配当金, 所得税, 住民税, 実益, [メモ欄]) " & _
                        "VALUES(?,?,?,?,?,?,?,?);"
            ' 配当ID is left out of the column list, so the database assigns it; the auto-increment
            ' value the DataTable gives a new row only serves as its key in memory.
            insertcmd = New OleDbCommand(strSQL, conn)
            insertcmd.CommandTimeout = 15   'タイムアウト値に指定した秒数が経過すると
            '                               'コマンドは中止となる

            dadpt.InsertCommand = insertcmd

            'Set Parameter
            prm = New OleDbParameter
            ' Current row values are bound in the same order as the eight columns in the INSERT
            ' column list.
            prm.ParameterName = "配当日"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "配当日"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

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
            prm.ParameterName = "配当金"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "配当金"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "所得税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "住民税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "実益"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "実益"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "メモ欄"
            prm.OleDbType = OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.InsertCommand.Parameters.Add(prm)

            'UPDATEコマンドのプロパティ設定
            strSQL = "UPDATE 配当金データ " & _
                        "SET 配当日 =?, 銘柄コード =?, 銘柄名 =?, 配当金 =?, " & _
                        "所得税 =?, 住民税 =?, 実益 =?, メモ欄 =? " & _
                        "WHERE (配当ID =?) AND (配当日 =? OR ? IS NULL AND 配当日 IS NULL) AND " & _
                        "(銘柄コード =? OR ? IS NULL AND 銘柄コード IS NULL) AND " & _
                        "(銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND " & _
                        "(配当金 =? OR ? IS NULL AND 配当金 IS NULL) AND " & _
                        "(所得税 =? OR ? IS NULL AND 所得税 IS NULL) AND " & _
                        "(住民税 =? OR ? IS NULL AND 住民税 IS NULL) AND " & _
                        "(実益 =? OR ? IS NULL AND 実益 IS NULL) AND " & _
                        "(メモ欄 =? OR ? IS NULL AND メモ欄 IS NULL);"
            ' The SET part takes the eight current values and the WHERE part repeats the DELETE's
            ' original-value test, so 25 placeholders are bound by position: 8 Current parameters
            ' first, then Original_配当ID, then the 16 paired originals.
            updatecmd = New OleDbCommand(strSQL, conn)
            updatecmd.CommandTimeout = 15   'タイムアウト値に指定した秒数が経過すると
            '                               'コマンドは中止となる

            dadpt.UpdateCommand = updatecmd

            'Set Parameter
            prm = New OleDbParameter
            prm.ParameterName = "配当日"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "配当日"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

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
            prm.ParameterName = "配当金"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "配当金"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "所得税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "住民税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "実益"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "実益"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "メモ欄"
            prm.OleDbType = OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = DataRowVersion.Current
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            ' From here on the parameters match the WHERE placeholders and take the Original
            ' version, so an edited row is found by the values it had before it was edited.
            prm.ParameterName = "Original_配当ID"
            prm.OleDbType = OleDbType.Integer
            prm.SourceColumn = "配当ID"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_配当日"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "配当日"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_配当日1"
            prm.OleDbType = OleDbType.DBDate
            prm.SourceColumn = "配当日"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_銘柄コード1"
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
            prm.ParameterName = "Original_配当金"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "配当金"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_配当金1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "配当金"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_所得税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_所得税1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_住民税"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_住民税1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_実益"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "実益"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_実益1"
            prm.OleDbType = OleDbType.Currency
            prm.SourceColumn = "実益"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_メモ欄"
            prm.OleDbType = OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            prm = New OleDbParameter
            prm.ParameterName = "Original_メモ欄1"
            prm.OleDbType = OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = DataRowVersion.Original
            dadpt.UpdateCommand.Parameters.Add(prm)

            '******************************
            '**      作成
            '******************************
            JyoSet = New DataSet

            'テーブル作成
            dtTable = JyoSet.Tables.Add("配当金データ")
            ' Only the key column is declared here; Fill adds the remaining columns from the
            ' query's result. Making 配当ID the primary key lets Fill match rows by key, and
            ' auto-increment gives every row added in the grid a key, which keeps it inside the
            ' view's "配当ID IS NOT NULL" filter.
            Dim dc1 As DataColumn = _
            dtTable.Columns.Add("配当ID", System.Type.GetType("System.Int32"))
            '主キーの設定
            Dim pk(0) As DataColumn
            pk(0) = dc1
            dtTable.PrimaryKey = pk
            dc1.AutoIncrement = True

            'データ読み込み
            dadpt.Fill(JyoSet, "配当金データ")

            ' Shows all rows with a key, sorted by date and then by ID, so a row whose date is
            ' changed moves to its new place; rows deleted in memory drop out of the view.
            JyoDv = New DataView(JyoSet.Tables("配当金データ"), "配当ID IS NOT NULL", "配当日,配当ID", DataViewRowState.CurrentRows Or DataViewRowState.ModifiedCurrent)

            'データグリッドのテーブルスタイルセット
            Set_DataGridTableStyle()

            dbgJouZei.DataSource = JyoDv
            ' Puts the cursor on the last (latest-dated) row; with an empty view the index would
            ' be -1, so the step is skipped.
            If JyoDv.Count <> 0 Then
                dbgJouZei.CurrentRowIndex = JyoDv.Count - 1
            End If
            ' These defaults apply only to rows added from now on, so a new row starts with 0 in
            ' all four amount columns; rows already loaded keep any nulls, which the cell handlers
            ' later replace with 0.
            JyoSet.Tables("配当金データ").Columns("配当金").DefaultValue = 0
            JyoSet.Tables("配当金データ").Columns("所得税").DefaultValue = 0
            JyoSet.Tables("配当金データ").Columns("住民税").DefaultValue = 0
            JyoSet.Tables("配当金データ").Columns("実益").DefaultValue = 0

            '銘柄コードセレクトボックスのアイテムのセット
            strSQL = "SELECT 売買銘柄情報.* " & _
            "FROM 売買銘柄情報 " & _
            "ORDER BY 銘柄コード;"
            ' Every stock in 売買銘柄情報, ordered by code, becomes an entry of the filter list.
            MeiSet = clsAccessData.selectBySQL(strSQL, "売買銘柄情報")

            cboMeiSel.Items.Clear()
            vRows = MeiSet.Tables("売買銘柄情報").Select   '全データの取り出し

            ' Entry 0 means "no filter". Each other entry is the code, two spaces and the name,
            ' and the filter handler reads back only the first four characters; for example "1234
            ' Name" filters on code "1234".
            cboMeiSel.Items.Add("0000  (全て)")
            For rowNo = 0 To vRows.Length - 1
                cboMeiSel.Items.Add(vRows(rowNo)("銘柄コード") & "  " & vRows(rowNo)("銘柄名"))
            Next
            ' DropDownList allows only the listed entries, so the selected text always has the
            ' code-plus-name format.
            cboMeiSel.DropDownStyle = ComboBoxStyle.DropDownList

            ' Shows the starting total before any edit; it is recomputed after each tax or filter
            ' change.
            SumComp()

            strSQL = "SELECT システム.* " & _
                    "FROM システム;"
            SysSet = clsAccessData.selectBySQL(strSQL, "システム")

            If SysSet.Tables("システム").Rows.Count <> 0 Then
                drTable = SysSet.Tables("システム").Rows(0)
                ' The column value is converted to Boolean when it is stored in the field.
                bZeiComp = drTable("配当金税の自動計算")
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New System.Exception(ex.ToString())

        Finally
            If Not MeiSet Is Nothing Then
                MeiSet.Dispose()
            End If
            '*********************************
            ' データベースクローズ(OLE DB.NET)
            '*********************************
            If Not conn Is Nothing Then
                ' Closing here leaves no open connection while the form is idle; the adapter
                ' reopens it by itself when Update runs.
                conn.Close()
            End If
            '************************************************************
            ' クリア
            '************************************************************
            If Not SysSet Is Nothing Then
                SysSet.Dispose()
            End If
            If Not drTable Is Nothing Then
                drTable = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Saves all changes made in this form in one pass, and is the only place where changes are
    ''' written. Afterwards the adapter, its commands and the DataSet are disposed, so the form
    ''' cannot save a second time.
    ''' </summary>
    Private Sub frmInputHai_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        Dim rowNo As Long   'データテーブルアクセス作業域

        Try

            ' conn is reassigned here from getSqlConn, but the Update below runs through the
            ' commands built in Load, which keep the connection object assigned to them there.
            conn = clsAccessData.getSqlConn()

            ' A cell still being edited is only pushed into its DataRow by EndEdit, so without
            ' this step the last value typed before closing would not be saved. Only a row whose
            ' 配当日 cell is not null is ended; grid row numbers are view positions, so JyoDv(rowNo)
            ' is that same row.
            If JyoDv.Count <> 0 Then
                rowNo = dbgJouZei.CurrentCell.RowNumber
                If Not IsDBNull(dbgJouZei.Item(rowNo, 0)) Then
                    JyoDv(rowNo).EndEdit()
                End If
            End If

            ' Sends every added, modified and deleted row of the table through the INSERT, UPDATE
            ' and DELETE commands; a concurrency mismatch or database error stops the save and is
            ' shown and rethrown.
            dadpt.Update(JyoSet, "配当金データ")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New System.Exception(ex.ToString())

        Finally

            '*********************************
            ' データベースクローズ(OLE DB.NET)
            '*********************************
            If Not conn Is Nothing Then
                conn.Close()
            End If
            '************************************************************
            ' クリア
            '************************************************************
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
        End Try

    End Sub

    ''' <summary>
    ''' Builds the one table style for the grid. The order in which columns are added fixes the
    ''' column indexes that every other handler uses with dbgJouZei.Item, so inserting, removing or
    ''' reordering a column here means changing those indexes too.
    ''' </summary>
    Private Sub Set_DataGridTableStyle()

        Dim myTableStyle As New DataGridTableStyle
        Dim cst As DataGridTextBoxColumn
        Dim csm As MyColorColumn
        Dim tbx As TextBox

        Try
            myTableStyle.MappingName = "配当金データ"
            myTableStyle.HeaderBackColor = Color.FromArgb(CType(153, Byte), CType(204, Byte), CType(204, Byte))
            myTableStyle.HeaderForeColor = Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(255, Byte))

            '配当日の設定
            cst = New DataGridTextBoxColumn
            cst.MappingName = "配当日"
            cst.HeaderText = "配当日"
            ' Dates are shown as year/month/day; the NullText below makes an empty date cell show
            ' as blank.
            cst.Format = "yyyy/MM/dd"
            cst.Alignment = HorizontalAlignment.Center
            cst.Width = 100
            cst.NullText = ""
            cst.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            cst.TextBox.TabIndex = 0
            myTableStyle.GridColumnStyles.Add(cst)
            cst = Nothing

            '銘柄コードの設定
            cst = New DataGridTextBoxColumn
            cst.MappingName = "銘柄コード"
            cst.HeaderText = "銘柄ｺｰﾄﾞ"
            cst.Alignment = HorizontalAlignment.Center
            cst.Width = 75
            cst.NullText = ""
            cst.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            cst.TextBox.TabIndex = 1
            myTableStyle.GridColumnStyles.Add(cst)
            ' The code column's editing text box gets the Validating handler, so the stock name is
            ' looked up whenever the user leaves a code cell.
            tbx = cst.TextBox
            AddHandler tbx.Validating, AddressOf Me.tbMeiCd_Validating
            cst = Nothing

            '銘柄名の設定
            cst = New DataGridTextBoxColumn
            cst.MappingName = "銘柄名"
            cst.HeaderText = "銘柄名"
            cst.Width = 180
            cst.NullText = ""
            cst.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            myTableStyle.GridColumnStyles.Add(cst)
            cst = Nothing

            '配当金の設定
            cst = New MyColorColumn
            cst.MappingName = "配当金"
            cst.HeaderText = "配当金"
            cst.Format = "#,##0"
            cst.Alignment = HorizontalAlignment.Right
            cst.Width = 75
            ' The number 0 becomes the text "0", so null amounts display as 0 rather than as a
            ' blank cell.
            cst.NullText = 0
            cst.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            cst.TextBox.TabIndex = 3
            myTableStyle.GridColumnStyles.Add(cst)
            ' Leaving the dividend cell runs tbHaiKin_Validated, which recomputes both taxes and
            ' 実益 for the current row.
            tbx = cst.TextBox
            AddHandler tbx.Validated, AddressOf Me.tbHaiKin_Validated
            cst = Nothing

            '所得税の設定
            csm = New MyColorColumn
            csm.MappingName = "所得税"
            csm.HeaderText = "所得税"
            csm.Format = "#,##0"
            csm.Alignment = HorizontalAlignment.Right
            csm.Width = 75
            csm.NullText = 0
            csm.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            csm.ColBackColor = _
            Color.FromArgb(CType(210, Byte), CType(255, Byte), CType(255, Byte))
            csm.TextBox.TabIndex = 4
            myTableStyle.GridColumnStyles.Add(csm)
            csm = Nothing

            '住民税の設定
            csm = New MyColorColumn
            csm.MappingName = "住民税"
            csm.HeaderText = "住民税"
            csm.Format = "#,##0"
            csm.Alignment = HorizontalAlignment.Right
            csm.Width = 75
            csm.NullText = 0
            csm.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            csm.ColBackColor = _
            Color.FromArgb(CType(210, Byte), CType(255, Byte), CType(255, Byte))
            csm.TextBox.TabIndex = 5
            myTableStyle.GridColumnStyles.Add(csm)
            csm = Nothing

            '実益の設定
            csm = New MyColorColumn
            csm.MappingName = "実益"
            csm.HeaderText = "実益"
            csm.Format = "#,##0"
            csm.Alignment = HorizontalAlignment.Right
            csm.Width = 75
            csm.NullText = 0
            csm.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            csm.ColBackColor = _
            Color.FromArgb(CType(210, Byte), CType(255, Byte), CType(255, Byte))
            csm.TextBox.TabIndex = 6
            ' The net amount is computed by the handlers, and its editing text box is taken out of
            ' the tab order.
            csm.TextBox.TabStop = False
            myTableStyle.GridColumnStyles.Add(csm)
            csm = Nothing

            'メモ欄の設定
            cst = New DataGridTextBoxColumn
            cst.MappingName = "メモ欄"
            cst.HeaderText = "メモ欄"
            cst.Width = 240
            cst.NullText = ""
            cst.TextBox.BackColor = Color.FromArgb(CType(164, Byte), CType(255, Byte), CType(164, Byte))
            cst.TextBox.TabIndex = 7
            myTableStyle.GridColumnStyles.Add(cst)
            cst = Nothing

            'dbgJouZeiの更新
            dbgJouZei.TableStyles.Add(myTableStyle)
            myTableStyle = Nothing

            'dbgJouZeiのプロパティの設定
            dbgJouZei.CaptionBackColor = Color.FromArgb(CType(153, Byte), CType(204, Byte), CType(204, Byte))

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New System.Exception(ex.ToString())

        Finally

            ' Each variable is set to Nothing once its object has been handed to the grid, so
            ' these disposals run only when a failure occurred part way through the build.
            If Not myTableStyle Is Nothing Then
                myTableStyle.Dispose()
            End If
            If Not cst Is Nothing Then
                cst.Dispose()
            End If
            If Not csm Is Nothing Then
                csm.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs each time the cursor moves to another cell. It refuses to continue when earlier cells
    ''' of the row are empty, and on arrival at a tax or net cell it recomputes 実益 and the total.
    ''' Errors are only shown, not rethrown, so moving around the grid never stops the form.
    ''' </summary>
    Private Sub dbgJouZei_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbgJouZei.CurrentCellChanged

        Dim colNo As Integer
        Dim rowNo As Long
        Dim drTable As DataRow

        Try

            rowNo = dbgJouZei.CurrentCell.RowNumber
            colNo = dbgJouZei.CurrentCell.ColumnNumber

            ' Moving into columns 1–6 needs a 配当日, and moving into columns 2–6 also needs a stock
            ' code; columns 0 and 7 are never checked. For example, moving to 配当金 (3) on a row
            ' with a date but no code shows the second message and skips the calculation below.
            If colNo >= 1 And colNo <= 6 Then
                If IsDBNull(dbgJouZei.Item(rowNo, 0)) Then
                    MessageBox.Show("配当日が未入力です。", "配当金データ")
                    Exit Sub
                ElseIf colNo >= 2 And colNo <= 6 AndAlso IsDBNull(dbgJouZei.Item(rowNo, 1)) Then
                    MessageBox.Show("銘柄コードが未入力です。", "配当金データ")
                    Exit Sub
                End If
            End If

            Select Case colNo

                ' Entering either tax cell or 実益 fills empty amounts with 0 and sets 実益 = 配当金 −
                ' (所得税 + 住民税), so a 住民税 just typed counts too. For example, 10,000 − (1,500 + 500) =
                ' 8,000. The total below is then refreshed.
                Case 4, 5, 6
                    ' Zero-filling first keeps the subtraction below from meeting a null value.
                    If IsDBNull(dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3)) Then
                        dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3) = 0
                    End If
                    If IsDBNull(dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 4)) Then
                        dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 4) = 0
                    End If
                    If IsDBNull(dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5)) Then
                        dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5) = 0
                    End If

                    dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 6) = dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3) - (dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 4) + dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5))

                    '損益計の再計算
                    SumComp()
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally

            If Not drTable Is Nothing Then
                drTable = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Entering an empty grid sets its current cell on the new-row line, so that the grid starts the row.
    ''' </summary>
    Private Sub dbgJouZei_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbgJouZei.Enter

        ' Mono's grid starts a row when such a cell is set, not when typing begins: the first value typed on an empty grid was lost.
        If JyoDv.Count = 0 Then dbgJouZei.CurrentCell = New DataGridCell(0, 0)

    End Sub

    ''' <summary>
    ''' Rebuilds the bound view for the chosen stock, or for all rows when entry 0 is chosen, and
    ''' recomputes the total. Because JyoDv is replaced, every later row number and count in the
    ''' handlers refers to the filtered view.
    ''' </summary>
    Private Sub cboMeiSel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMeiSel.SelectedIndexChanged

        Try
            ' SelectedItem is Nothing when the list has been cleared, and then nothing is changed.
            If Not IsNothing(cboMeiSel.SelectedItem) Then
                If cboMeiSel.SelectedIndex <> 0 Then
                ' The first four characters of the entry are the stock code, as laid out by Load.
                JyoDv = New DataView(JyoSet.Tables("配当金データ"), _
                                     "銘柄コード='" & Mid(cboMeiSel.SelectedItem, 1, 4) & "'", _
                                     "配当日,配当ID", _
                                     DataViewRowState.CurrentRows Or DataViewRowState.ModifiedCurrent)

                Else
                    JyoDv = New DataView(JyoSet.Tables("配当金データ"), _
                    "配当ID IS NOT NULL", _
                    "配当日,配当ID", _
                    DataViewRowState.CurrentRows Or DataViewRowState.ModifiedCurrent)

                End If

                dbgJouZei.DataSource = JyoDv

                ' The total covers only the rows the new view shows.
                SumComp()

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Attached in Set_DataGridTableStyle to the code column's text box. It looks up the typed code
    ''' in 銘柄マスタ and copies the name into column 2; an unknown code only shows a message, since
    ''' e.Cancel is left unset and focus leaves the cell anyway.
    ''' </summary>
    Private Sub tbMeiCd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim colNo As Integer
        Dim rowNo As Long
        Dim strSQL As String
        Dim MeiSet As DataSet
        Dim drTable As DataRow

        Try

            ' With no rows in the view there is no grid row to read, so the handler returns at
            ' once.
            If JyoDv.Count = 0 Then
                Exit Sub
            End If

            rowNo = dbgJouZei.CurrentCell.RowNumber
            colNo = dbgJouZei.CurrentCell.ColumnNumber

            If Not IsDBNull(dbgJouZei.Item(rowNo, 1)) Then
                strSQL = "SELECT 銘柄マスタ.* "
                strSQL = strSQL & "FROM 銘柄マスタ "
                ' Doubling single quotes keeps the code a single SQL string literal; for example,
                ' a code of O'X becomes 'O''X'.
                strSQL = strSQL & "WHERE 銘柄コード='" & Replace(CStr(dbgJouZei.Item(rowNo, 1)), "'", "''") & "';"
                MeiSet = clsAccessData.selectBySQL(strSQL, "銘柄マスタ")

                If MeiSet.Tables("銘柄マスタ").Rows.Count = 0 Then
                    MessageBox.Show("該当する銘柄コードはありません。", "配当金データ入力")
                Else
                    ' When the master holds several rows for the code, only the first one is used.
                    drTable = MeiSet.Tables("銘柄マスタ").Rows(0) '意味は、×行目という意味
                    dbgJouZei.Item(rowNo, 2) = drTable("銘柄名")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            '************************************************************
            ' クリア
            '************************************************************
            If Not MeiSet Is Nothing Then
                MeiSet.Dispose()
            End If
            If Not drTable Is Nothing Then
                drTable = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Attached to the dividend text box. It zero-fills an empty dividend and then recomputes the
    ''' taxes, so AutoTaxComp always has a numeric dividend to multiply.
    ''' </summary>
    Private Sub tbHaiKin_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            If JyoDv.Count = 0 Then
                Exit Sub
            End If

            If IsDBNull(dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3)) Then   '配当金
                dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3) = 0
            End If
            Call AutoTaxComp()

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Computes 所得税 (column 4) and 住民税 (column 5) for the current grid row from 税区分マスタ_配当金 rows 1
    ''' and 2, then sets 実益 = 配当金 − (所得税 + 住民税). Each rate is 新税率 when the row's 配当日 is on or after
    ''' 適用年月日, and 旧税率 otherwise, and is a percentage rounded through clsFraction to 0 digits. For
    ''' example, a dividend of 10,000 at 15 gives 1,500 before rounding.
    ''' </summary>
    Private Function AutoTaxComp()
        Dim dc As System.Data.OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim cm As OleDbCommand = New OleDbCommand
        Dim dr As OleDbDataReader
        Dim objFrac As New clsFraction
        Dim fRate As Single
        Dim dtyoFrom As Date

        Try
            dc = clsAccessData.getSqlConn()
            cm.Connection = dc
            ' Unlike the adapter, ExecuteReader needs an open connection, so it is opened here and
            ' closed again in Finally.
            dc.Open()

            ' OLE DB binds parameters by position, so the name "@taxkubun" only serves to look the
            ' parameter up in the collection.
            cm.CommandText = "SELECT * FROM 税区分マスタ_配当金 WHERE 税区分 = @taxkubun"
            cm.Parameters.Add(New OleDbParameter("@taxkubun", OleDbType.BigInt))
            cm.Parameters("@taxkubun").Value = 1
            dr = cm.ExecuteReader
            '所得税の自動計算
            If dr.Read Then
                ' The calculation needs the automatic-tax setting and a 配当日 to pick the rate;
                ' without either, both taxes are set to 0.
                If bZeiComp = True And Not IsDBNull(dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 0)) Then ' 配当日
                    objFrac = New clsFraction

                    dtyoFrom = dr("適用年月日")

                    If dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 0) >= dtyoFrom Then
                        fRate = dr("新税率")
                    Else
                        fRate = dr("旧税率")
                    End If

                    ' The Single rate is turned into Decimal before dividing, so the percentage
                    ' arithmetic is done in Decimal; a rate of 15 gives 0.15.
                    objFrac.pl数値 = dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3) * (CDec(fRate) / 100)
                    objFrac.pl桁数 = 0
                    objFrac.pl端数処理 = 1
                    objFrac.端数処理()
                    dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 4) = objFrac.pg結果
                    ' The first reader is closed before the second command runs, because the
                    ' connection cannot carry a second command while a reader is open on it.
                    If Not dr Is Nothing Then
                        dr.Close()
                    End If
                    cm = Nothing
                    '住民税の自動計算
                    cm = New OleDbCommand

                    cm.Connection = dc

                    cm.CommandText = "SELECT * FROM 税区分マスタ_配当金 WHERE 税区分 = @taxkubun"
                    cm.Parameters.Add(New OleDbParameter("@taxkubun", OleDbType.BigInt))
                    cm.Parameters("@taxkubun").Value = 2

                    dr = cm.ExecuteReader
                    If dr.Read Then
                        dtyoFrom = dr("適用年月日")

                        If dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 0) >= dtyoFrom Then
                            fRate = dr("新税率")
                        Else
                            fRate = dr("旧税率")
                        End If

                        objFrac.pl数値 = dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3) * (CDec(fRate) / 100)
                        objFrac.pl桁数 = 0
                        objFrac.pl端数処理 = 1
                        objFrac.端数処理()
                        dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5) = objFrac.pg結果
                        objFrac = Nothing
                    Else
                        ' A missing class-2 row zeroes only the resident tax and keeps the income
                        ' tax just computed.
                        dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5) = 0
                    End If
                Else
                    dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 4) = 0
                    dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5) = 0
                End If
            Else
                dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 4) = 0
                dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5) = 0
            End If
            ' Runs on every path, so 実益 always matches the taxes just written, including when they
            ' were set to 0.
            dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 6) = dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 3) - (dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 4) + dbgJouZei.Item(dbgJouZei.CurrentCell.RowNumber, 5))
        Catch ex As Exception
            Throw New System.Exception(ex.Message)

        Finally
            If Not cm Is Nothing Then
                cm.Dispose()
            End If
            If Not dr Is Nothing Then
                dr.Close()
            End If
            If Not dc Is Nothing Then
                dc.Close()
            End If
            If Not objFrac Is Nothing Then
                objFrac = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Deletes every selected grid row after one confirmation. Removal goes through the grid's
    ''' CurrencyManager, which deletes the underlying DataRow; a row that came from the database
    ''' then stays in the table marked Deleted until the DELETE command runs on close, while a row
    ''' added in this session simply disappears.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        Dim currencymgr As System.Windows.Forms.CurrencyManager
        Dim drResult As DialogResult
        Dim index As Integer

        Try
            drResult = MessageBox.Show("削除してもよろしいいですか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If drResult = DialogResult.Yes Then
                currencymgr = _
                    CType(dbgJouZei.BindingContext(dbgJouZei.DataSource, dbgJouZei.DataMember), CurrencyManager)
                If currencymgr.Count > 0 Then
                    ' Walking from the last row to the first keeps the indexes still to be checked
                    ' valid after each removal; for example, with rows 1 and 3 selected, removing
                    ' 3 first leaves row 1 where it was.
                    For index = currencymgr.Count - 1 To 0 Step -1
                        If dbgJouZei.IsSelected(index) Then
                            currencymgr.RemoveAt(index)
                        End If
                    Next
                    ' Refresh redraws the grid from the view after the removals.
                    currencymgr.Refresh()
                End If
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.Message)
        Finally
            If Not currencymgr Is Nothing Then
                currencymgr = Nothing
            End If
        End Try

    End Sub

    'データグリッドの行を削除する
    'データグリッドはバインドされていても、直接行の削除はできないように制限されている。
    'そのため、Deleteキーを押した時の処理としてデータビューから行を削除しようとすると制約エラーが発生する。
    '回避策として、 Me.ProcessCmdKey メソッドをオーバーライドし、Deleteキーが押された
    '時の処理を書き換えています。
    '参考資料 現場翻訳のVB.NETマクロ資料
    Protected Overrides Function ProcessCmdKey( _
     ByRef msg As System.Windows.Forms.Message, _
     ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Dim dr As DialogResult
        Dim ctlCntTokai As Control

        'キーが押された時の処理をベースクラスの処理に優先して行う
        Select Case keyData
            Case Keys.Enter
                ' Enter is turned into Tab so that Enter moves to the next cell; returning True
                ' stops the base class from also acting on Enter.
                SendKeys.Send("{TAB}")
                Return True
            Case Keys.Delete
                ' Only Enter and Delete are intercepted; every other key, and a Delete the user
                ' confirms, goes on to the base class.
                ctlCntTokai = ActiveControl
                If Not ctlCntTokai Is Nothing Then
                    ' The question is asked only when the current row is selected as a whole;
                    ' answering No swallows the key so nothing is deleted, while Yes lets the grid
                    ' delete the row itself.
                    If Me.dbgJouZei.IsSelected(Me.dbgJouZei.CurrentRowIndex) = True Then
                        dr = MessageBox.Show("削除してもよろしいいですか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If dr = DialogResult.No Then
                            Return True
                        End If
                    End If
                End If
        End Select

        'その他のキーはベースクラスの処理に任せる
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    ''' <summary>
    ''' Adds up the 実益 cell (column 6) of every row in the current view, skipping nulls, and shows
    ''' the sum in txt損益計 with thousands separators: red when negative, black at zero, blue when
    ''' positive. For example, rows of 8,000 and −500 show "7,500" in blue. An empty view skips the
    ''' loop and shows 0 in black.
    ''' </summary>
    Private Function SumComp()

        Dim i As Long
        Dim iCount As Long
        Dim sumTotal As Decimal

        Try

            ' The bound is the view's count, so the grid's empty new-row line is never read; under
            ' a stock filter only that stock's rows are totalled.
            iCount = JyoDv.Count - 1
            For i = 0 To iCount
                If Not IsDBNull(dbgJouZei.Item(i, 6)) Then
                    sumTotal = sumTotal + dbgJouZei.Item(i, 6)
                End If
            Next

            txt損益計.Text = Format(sumTotal, "#,##0")

            If sumTotal < 0 Then
                txt損益計.ForeColor = Color.Red
            End If
            If sumTotal = 0 Then
                txt損益計.ForeColor = Color.Black
            End If
            If sumTotal > 0 Then
                txt損益計.ForeColor = Color.Blue
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.Message)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Closing validates only the cell being left, as on Windows. Mono validates every cell of the
    ''' grid, and the dividend cell's Validated would recompute the current row's taxes over the
    ''' ones typed by hand.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        Return Validate()
    End Function

    Private Sub mnuMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        ' Closing raises the Closed event, which is where all pending changes are saved.
        Me.Close()
    End Sub

End Class
