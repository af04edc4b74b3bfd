''' <summary>
''' Lets the user enter and correct share trades from the 売買データ table in two DataGrids that share
''' one DataSet: dbgKai shows rows with 区分=0 and dbgUri shows rows with 区分=1, and lstMei narrows
''' both views to one 銘柄コード. Load builds the column styles first, then CreateDataSetBaibai and
''' CreateDataSetBaiMei fill BaiSet through hand-built OleDb adapters. Rows stay in memory until
''' Closed, or one of the 取引履歴 handlers, writes them back with daBaibai.Update. Each
''' CurrentCellChanged handler compares the cell just left with the value it recorded on entering
''' that cell (the bk fields and cuuRow/cuuCol), and on a difference recalculates the row through
''' 購入価額算出 or 約定受渡金額算出. Those calculations write through the grid's Item and commit the row with
''' 行確定, whose posted move of the current cell is flagged by bRowMoving so that no state is recorded
''' for the row's old place.
''' </summary>
Public Class frmInputBai
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' Only the designer call runs here; BaiSet, the adapters and the views are created in
    ''' frmInputBai_Load, so none of the handlers below can rely on them before Load has run.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region

    ' *** private variables ***

    Private m_fm As frmMain         ' 親フォームへのリンク

    'テーブルオブジェクト
    Private conn As System.Data.OleDb.OleDbConnection

    'テーブルデータアダプタ
    Private WithEvents daBaibai As System.Data.OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Adapter for 売買銘柄情報, built in CreateDataSetBaiMei. Its key 銘柄コード is set by the form itself,
    ''' so no value is read back after an insert, unlike daBaibai, whose WithEvents declaration lets
    ''' daBaibai_RowUpdated catch each insert.
    ''' </summary>
    Private daBaiMei As System.Data.OleDb.OleDbDataAdapter

    '（データアダプタの）コマンドオブジェクト
    Private selectcmd, deletecmd, insertcmd, updatecmd As System.Data.OleDb.OleDbCommand

    'データセットオブジェクト
    Private BaiSet As System.Data.DataSet

    'パラメータオブジェクト
    Private prm As System.Data.OleDb.OleDbParameter

    'データビューオブジェクト
    Private dvKai As System.Data.DataView
    ''' <summary>
    ''' dvKai and dvUri are two filtered views over the same 売買データ table, sorted by 約定日 then ID.
    ''' lstMei_Click replaces both with new views, so every method reads them from these fields each
    ''' time rather than keeping its own reference.
    ''' </summary>
    Private dvUri As System.Data.DataView

    'データテーブルオブジェクト
    Private dtTable As System.Data.DataTable

    '作業テーブル用変数群（買い）
    Private bkDate As Date
    Private bkCode As String
    ''' <summary>
    ''' bkSuu, bkTan and bktes hold the 株数, 単価 and 手数料 read when the 買い grid's current cell enters
    ''' that column. When the cell is left, dbgKai_CurrentCellChanged compares the cell with them
    ''' and recalculates only on a difference.
    ''' </summary>
    Private bkSuu As Long
    Private bkTan As Decimal
    Private bktes As Decimal
    ''' <summary>
    ''' cuuRow and cuuCol name the 買い grid cell that was current before the latest move, so the
    ''' handler can check the cell being left. Both start at 0, and column 0 has no recalculation
    ''' case, so the first event compares nothing.
    ''' </summary>
    Private cuuRow As Long
    Private cuuCol As Integer

    '作業テーブル用変数群（売り）
    Private bkDateUri As Date
    Private bkCodeUri As String
    ''' <summary>
    ''' Same role as the 買い fields, for dbgUri. dbgUri_CurrentCellChanged compares them against 株数
    ''' (3), 単価 (4) and 手数料 (6) of the 売り grid, where 手数料 sits one column further right than in the
    ''' 買い grid.
    ''' </summary>
    Private bkSuuUri As Long
    Private bkTanUri As Decimal
    Private bktesUri As Decimal
    ''' <summary>
    ''' Passed ByRef into 約定受渡金額算出, so when 行確定 finds the row at a new place in the sorted view,
    ''' this field is updated to that place as well.
    ''' </summary>
    Private cuuRowUri As Long
    Private cuuColUri As Integer

    ''' <summary>
    ''' Read from the システム row's 譲渡税の自動計算 in Load, and False when that table has no row. 所得税住民税算出
    ''' writes zero taxes when it is False, and the value is also passed on to SonReComp.
    ''' </summary>
    Private bZeiComp As Boolean     ' 税計算フラグ
    ''' <summary>
    ''' Read from 訂正可否. When False, the CurrentCellChanged handlers send Tab on entering computed
    ''' columns such as 金額, so keyboard entry passes over them.
    ''' </summary>
    Private bEdit As Boolean        ' 訂正可能モードフラグ(TRUEは可能）
    ''' <summary>
    ''' True from a row's move in its view until the grid is moved to it (行確定). The grid's move then
    ''' prepares the cell entered.
    ''' </summary>
    Private bRowMoving As Boolean

    ''' <summary>
    ''' Order matters here. The column styles are added before CreateDataSetBaibai binds the views,
    ''' the DefaultValues can only be set after Fill has created those columns, and the list is
    ''' filled from 売買銘柄情報 after CreateDataSetBaiMei has loaded it. Any exception is shown, then
    ''' rethrown as a new Exception that carries the full text of the original.
    ''' </summary>
    Private Sub frmInputBai_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Long
        Dim selRows() As DataRow
        Dim rowSet As DataRow
        Dim strSQL As String
        Dim dsSet As DataSet

        Try

            '試用モードチェック
            If mdlCommon.FNC_試用モードチェック(False) = 2 Then
                ' A result of 2 from FNC_試用モードチェック makes both grids read-only and shows the
                ' message; any other result leaves editing allowed. Loading continues in either
                ' case, so the data is still displayed.
                dbgKai.ReadOnly = True
                dbgUri.ReadOnly = True
                MessageBox.Show("試用回数が切れました。" & vbCrLf & "継続して使用される場合は、おそれいりますが解除キーを取得してください。", "株売買損益管理")
            End If

            ' The styles are found through their MappingName, the table name 売買データ. Set before the
            ' views are bound, the grids make their edit boxes with these columns.
            Call Set_DataGridTableStyle()

            'データセットの準備
            BaiSet = New DataSet
            ' Both calls add their table to BaiSet and fill it, and CreateDataSetBaibai also binds
            ' the grids. Both reuse the selectcmd, deletecmd, insertcmd, updatecmd and prm fields,
            ' so after this pair those fields refer to the 売買銘柄情報 commands.
            CreateDataSetBaibai()
            CreateDataSetBaiMei()

            '銘柄コンボボックス用にデータを読み込む
            lstMei.Items.Clear()

            '選択された銘柄の売買データを取得
            selRows = BaiSet.Tables("売買銘柄情報").Select()
            ' Entry 0 is the 0000 (全て) item. Every other entry is the code, a Tab and the name;
            ' the handlers take the code back with Mid(item, 1, 4) and the name from position 6
            ' on, and they treat index 0 as showing every 銘柄.
            lstMei.Items.Add("0000" & vbTab & "(全て)")
            For i = 0 To selRows.Length - 1
                ' Chr(9) is the same Tab character as vbTab in entry 0, and it is the character
                ' that the name extraction skips over at position 5.
                lstMei.Items.Add(selRows(CInt(i))("銘柄コード") & Chr(9) & selRows(CInt(i))("銘柄名"))
            Next
            ' Setting SelectedIndex does not raise Click, so the views built in
            ' CreateDataSetBaibai, which already show every row, stay bound.
            lstMei.SelectedIndex = 0
            lstMei.SelectionMode = SelectionMode.One

            'データグリッドの表示設定ルーチンを呼ぶ
            BaiSet.Tables("売買データ").Columns("区分").DefaultValue = 0
            ' These defaults fill any row that a grid starts on its new-row line, so the
            ' arithmetic in 購入価額算出 and 約定受渡金額算出 meets 0 rather than DBNull in columns the user has
            ' not typed. 区分 defaults to 0, which matches the 買い filter; the 売り handlers overwrite
            ' it with 1.
            BaiSet.Tables("売買データ").Columns("株数").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("単価").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("手数料").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("金額").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("約定金額").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("取得単価").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("取得価額").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("譲渡損益").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("所得税").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("住民税").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("実損益").DefaultValue = 0
            BaiSet.Tables("売買データ").Columns("回収率").DefaultValue = 0
            ' Now is evaluated once, here, so every row added in this session gets the same 登録日時:
            ' the time the form loaded, not the time the row was entered. That value then takes
            ' part in the WHERE of the UPDATE and DELETE commands like any other column.
            BaiSet.Tables("売買データ").Columns("登録日時").DefaultValue = Now

            'システムテーブルから各種情報を取得
            strSQL = "SELECT システム.* "
            strSQL = strSQL & "FROM システム;"
            ' selectBySQL hands back a DataSet whose table carries the name given as the second
            ' argument. Only its first row is read below; any further rows are ignored.
            dsSet = clsAccessData.selectBySQL(strSQL, "システム")

            'データが１件もない場合はスキップ
            If dsSet.Tables("システム").Rows.Count <> 0 Then
                rowSet = dsSet.Tables("システム").Rows(0)
                ' CBool of a DBNull field throws and goes to the Catch, whereas a missing row
                ' simply leaves both flags False.
                bZeiComp = CBool(rowSet("譲渡税の自動計算"))
                bEdit = CBool(rowSet("訂正可否"))
            End If


        Catch exc As Exception

            MessageBox.Show(exc.Message)
            ' Rethrown as a plain Exception holding exc.ToString, so the original exception type
            ' is lost but its stack text survives in the message.
            Throw New Exception(exc.ToString)

        Finally

            ' dsSet is still Nothing if the exception came before selectBySQL returned, which is
            ' why it is tested before Dispose. Setting rowSet to Nothing only drops the local
            ' reference.
            If Not dsSet Is Nothing Then dsSet.Dispose()
            If Not rowSet Is Nothing Then rowSet = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Runs after the current cell has moved, so CurrentCell is already the new cell while cuuRow
    ''' and cuuCol still name the cell just left. The handler first enforces entry order, then
    ''' recalculates the row left if its 株数, 単価 or 手数料 differs from the value recorded on entry, and
    ''' finally records the new cell's value and Tab-skips computed columns.
    ''' </summary>
    Private Sub dbgKai_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dbgKai.CurrentCellChanged

        Dim CurCol As Integer   ' カレントのカラム番号
        Dim CurRow As Long      ' カレントの行番号
        Dim drNew As DataRow

        Try

            CurRow = dbgKai.CurrentCell.RowNumber
            CurCol = dbgKai.CurrentCell.ColumnNumber

            '入力規制
            If (CurCol >= 1) And (CurCol <= 9) Then
                ' Entering 銘柄コード or any later column while 約定日 is empty shows the message and
                ' leaves at once. cuuRow and cuuCol are then not updated, so the previous cell
                ' stays the one compared on the next move. For example, tabbing from an empty 約定日
                ' into 銘柄コード warns, while moving back to column 0 passes, because 0 is outside 1
                ' to 9.
                If IsDBNull(dbgKai.Item(CInt(CurRow), 0)) Then
                    MessageBox.Show("約定日が未入力です。", "売買データ（買い）")
                    Exit Sub
                End If
                If (CurCol >= 2) And (CurCol <= 9) Then
                    ' Columns 2 to 9 also need 銘柄コード. Column 10, the hidden ID, lies outside both
                    ' ranges and is never checked.
                    If IsDBNull(dbgKai.Item(CInt(CurRow), 1)) Then
                        MessageBox.Show("銘柄コードが未入力です。", "売買データ（買い）")
                        Exit Sub
                    End If
                End If
            End If

            ' The row left may no longer exist, for instance after a Delete removed the last row;
            ' the Count - 1 >= cuuRow test keeps Item from reading past the end. With 3 rows and
            ' cuuRow 3, the test is 2 >= 3, which is False, so nothing is recalculated.
            If (dvKai.Count - 1) >= cuuRow Then

                ' Only the three input columns lead to a recalculation. Edits to 金額 or メモ欄 are
                ' stored as typed.
                Select Case cuuCol

                    Case 3      '株数

                        'NULL対策
                        If IsDBNull(dbgKai.Item(CInt(cuuRow), cuuCol)) Then dbgKai.Item(CInt(cuuRow), cuuCol) = 0

                        ' The stored cell is compared with bkSuu through late binding. A cell that
                        ' was DBNull has just been set to 0, so clearing a 株数 of 100 counts as a
                        ' change and recalculates with 0 shares.
                        If Not dbgKai.Item(CInt(cuuRow), cuuCol) = bkSuu Then

                            購入価額算出(cuuRow)

                        End If

                    Case 4      '単価

                        'NULL対策
                        If IsDBNull(dbgKai.Item(CInt(cuuRow), cuuCol)) Then dbgKai.Item(CInt(cuuRow), cuuCol) = 0

                        ' A 単価 change both recalculates and registers the 銘柄. 購入価額算出 takes cuuRow
                        ' ByRef, so after 行確定 the Item reads below use the row's new place in the
                        ' sorted view.
                        If Not dbgKai.Item(CInt(cuuRow), cuuCol) = bkTan Then

                            購入価額算出(cuuRow)

                            '銘柄に追加処理
                            If Not IsDBNull(dbgKai.Item(CInt(cuuRow), 1)) And Not IsDBNull(dbgKai.Item(CInt(cuuRow), 2)) Then

                                ' Rows.Find works because CreateDataSetBaiMei made 銘柄コード the
                                ' primary key of 売買銘柄情報. Nothing means the code is not in the
                                ' table yet.
                                drNew = BaiSet.Tables("売買銘柄情報").Rows.Find(dbgKai.Item(CInt(cuuRow), 1))

                                If IsNothing(drNew) Then

                                    'リストボックスに追加
                                    lstMei.Items.Add(dbgKai.Item(CInt(cuuRow), 1) & Chr(9) & dbgKai.Item(CInt(cuuRow), 2))

                                    ' The new 銘柄 goes into both the list and BaiSet's table. It
                                    ' reaches the data file only when Closed calls
                                    ' daBaiMei.Update, with 銘柄名カナ left DBNull. Only 単価 edits reach
                                    ' this step, so a 銘柄 whose 単価 is never changed in the grid is
                                    ' not added.
                                    drNew = BaiSet.Tables("売買銘柄情報").NewRow()
                                    drNew("銘柄コード") = dbgKai.Item(CInt(cuuRow), 1)
                                    drNew("銘柄名") = dbgKai.Item(CInt(cuuRow), 2)
                                    BaiSet.Tables("売買銘柄情報").Rows.Add(drNew)

                                End If
                            End If
                        End If

                    Case 5      '手数料

                        'NULL対策
                        If IsDBNull(dbgKai.Item(CInt(cuuRow), cuuCol)) Then dbgKai.Item(CInt(cuuRow), cuuCol) = 0

                        ' Same pattern as 株数. For example, 100 shares at 1,500 with the fee
                        ' cleared makes the fee 0, and 金額 is recalculated as 150,000.
                        If Not dbgKai.Item(CInt(cuuRow), cuuCol) = bktes Then

                            購入価額算出(cuuRow)

                        End If

                End Select
            End If
            ' The row left moved in its view: the grid's move to it prepares the cell entered.
            If bRowMoving Then Exit Sub

            '空のカラムグリッドに遷移時に初期処理
            Select Case CurCol

                Case 2

                Case 3

                    ' The value on entry is stored so that the next move can tell whether it
                    ' changed. CLng of a DBNull cell would throw into the Catch; the NullText of 0
                    ' only changes how an empty cell looks.
                    bkSuu = CLng(dbgKai.Item(CInt(CurRow), 3))

                Case 4

                    bkTan = CDec(dbgKai.Item(CInt(CurRow), 4))

                Case 5

                    bktes = CDec(dbgKai.Item(CInt(CurRow), 5))

                Case 6  '金額

                    ' When bEdit is False, 金額 is passed over with a Tab, so it keeps the value
                    ' 購入価額算出 wrote. When bEdit is True the user may overwrite it, and that edit
                    ' triggers no recalculation.
                    If Not bEdit Then SendKeys.Send("{TAB}")

                Case 7

                ' Columns 8 to 10 have width 0 yet still take column numbers. Each Tab raises this
                ' handler again, so the Tabs keep moving the cell until it leaves these three
                ' columns.
                Case 8, 9, 10

                    '区分、約定金額、ID（スキップ）
                    SendKeys.Send("{TAB}")

            End Select

            ' Recorded only at the end, after the checks above. An early Exit Sub leaves the old
            ' cell in place, so its pending comparison runs again on the next move.
            cuuRow = CurRow
            cuuCol = CurCol

        Catch exc As Exception

            ' Errors are shown and swallowed here, including those rethrown by the calculation
            ' functions. A failed recalculation therefore leaves cuuRow and cuuCol unchanged and
            ' the grid still usable.
            MessageBox.Show(exc.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same scheme as dbgKai_CurrentCellChanged, for the 売り grid. It checks entry order across
    ''' columns 1 to 17, recalculates the row left through 約定受渡金額算出 when 株数 (3), 単価 (4) or 手数料 (6)
    ''' changed, records the entered value, and Tab-skips computed columns.
    ''' </summary>
    Private Sub dbgUri_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dbgUri.CurrentCellChanged

        Dim CurCol As Integer   ' カレントのカラム番号
        Dim CurRow As Long      ' カレントの行番号

        Try

            CurRow = dbgUri.CurrentCell.RowNumber
            CurCol = dbgUri.CurrentCell.ColumnNumber

            '入力規制
            If (CurCol >= 1) And (CurCol <= 17) Then
                ' Columns 1 to 17 require 約定日, and columns 2 to 17 require 銘柄コード; this range also
                ' takes in the hidden 区分 and ID columns.
                If IsDBNull(dbgUri.Item(CInt(CurRow), 0)) Then
                    MessageBox.Show("約定日が未入力です。", "売買データ（売り）")
                    Exit Sub
                End If
                If (CurCol >= 2) And (CurCol <= 17) Then
                    If IsDBNull(dbgUri.Item(CInt(CurRow), 1)) Then
                        MessageBox.Show("銘柄コードが未入力です。", "売買データ（売り）")
                        Exit Sub
                    End If
                End If
            End If

            ' Guards against reading a row left that is gone, as in the 買い handler, for example
            ' after a Delete removed the last row.
            If (dvUri.Count - 1) >= cuuRowUri Then

                Select Case cuuColUri

                    Case 3      '株数

                        'NULL対策
                        If IsDBNull(dbgUri.Item(CInt(cuuRowUri), cuuColUri)) Then dbgUri.Item(CInt(cuuRowUri), cuuColUri) = 0

                        ' 約定受渡金額算出 receives cuuRowUri ByRef. When 行確定 moves the row, the field
                        ' follows it, and the tax and 実損益 steps inside write to the new place.
                        If Not dbgUri.Item(CInt(cuuRowUri), cuuColUri) = bkSuuUri Then

                            約定受渡金額算出(cuuRowUri)

                        End If

                    ' Unlike the 買い handler, a 単価 change here adds no 銘柄 to lstMei or to 売買銘柄情報.
                    Case 4      '単価

                        'NULL対策
                        If IsDBNull(dbgUri.Item(CInt(cuuRowUri), cuuColUri)) Then dbgUri.Item(CInt(cuuRowUri), cuuColUri) = 0

                        If Not dbgUri.Item(CInt(cuuRowUri), cuuColUri) = bkTanUri Then

                            約定受渡金額算出(cuuRowUri)

                        End If

                    Case 6      '手数料

                        'NULL対策
                        If IsDBNull(dbgUri.Item(CInt(cuuRowUri), cuuColUri)) Then dbgUri.Item(CInt(cuuRowUri), cuuColUri) = 0

                        If Not dbgUri.Item(CInt(cuuRowUri), cuuColUri) = bktesUri Then

                            約定受渡金額算出(cuuRowUri)

                        End If

                End Select
            End If
            ' The row left moved in its view: the grid's move to it prepares the cell entered.
            If bRowMoving Then Exit Sub

            '空のカラムグリッドに遷移時に初期処理
            Select Case CurCol

                Case 2

                Case 3

                    ' These are the entry values of the three input columns. 手数料 is read from
                    ' column 6 further down, its place in the 売り grid.
                    bkSuuUri = CLng(dbgUri.Item(CInt(CurRow), 3))

                Case 4

                    bkTanUri = CDec(dbgUri.Item(CInt(CurRow), 4))

                Case 5

                    ' Column 5 is 約定金額, written by 約定受渡金額算出. It is passed over with Tab only when
                    ' bEdit is False.
                    If Not bEdit Then SendKeys.Send("{TAB}")

                Case 6

                    bktesUri = CDec(dbgUri.Item(CInt(CurRow), 6))

                ' Columns 7 to 14 are all computed. With bEdit True the user may type over them,
                ' but such edits trigger no recalculation and are overwritten the next time 株数, 単価
                ' or 手数料 changes.
                Case 7, 8, 9, 10, 11, 12, 13, 14

                    '■受渡金額、取得単価、取得価額、譲渡損益、所得税、住民税、実損益、回収率(計算後のスキップ)
                    If Not bEdit Then SendKeys.Send("{TAB}")

                ' The hidden width-0 columns are always skipped, even when bEdit is True.
                Case 16, 17 '区分、ID

                    SendKeys.Send("{TAB}")

            End Select

            ' Sets 区分 to 1 on every move within a row that has a 約定日. A row started here would
            ' otherwise keep the table's DefaultValue of 0, and once committed it would drop out
            ' of dvUri's 区分=1 filter and match dvKai's instead. This step comes after the
            ' bRowMoving check, so it is skipped on a move that 行確定 will redo.
            If Not IsDBNull(dbgUri.Item(CInt(CurRow), 0)) Then dbgUri.Item(CInt(CurRow), 16) = 1

            ' Reached only when no early exit happened, exactly as in the 買い handler.
            cuuRowUri = CurRow
            cuuColUri = CurCol

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Entering an empty grid sets its current cell on the new-row line, so that the grid starts the row.
    ''' </summary>
    Private Sub dbg_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbgKai.Enter, dbgUri.Enter

        ' Mono's grid starts a row when such a cell is set, not when typing begins: the first value typed on an empty grid was lost.
        If CType(CType(sender, DataGrid).DataSource, DataView).Count = 0 Then CType(sender, DataGrid).CurrentCell = New DataGridCell(0, 0)

    End Sub

    ''' <summary>
    ''' Writes every pending change back when the form closes. It first commits each grid's current
    ''' row, because a row still being edited, such as one just typed on the new-row line, is not
    ''' yet part of the table that Update reads. 売買データ is saved before 売買銘柄情報; an error in either is
    ''' shown, and the Finally still disposes BaiSet.
    ''' </summary>
    Private Sub frmInputBai_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        Dim CurRow As Long

        Try

            ' The adapters' commands keep the connection object they were built with, so the
            ' Update calls below use those. The connection fetched here is closed in the Finally.
            conn = clsAccessData.getSqlConn()

            ' *** グリッドの最下行で「登録」を選択し、そのまま閉じた場合の処理 ***

            ' 買い
            If dvKai.Count <> 0 Then

                'グリッドの値をセットする
                CurRow = dbgKai.CurrentCell.RowNumber
                ' A row whose 約定日 is still empty is not committed; EndEdit is called only on a row
                ' that has one.
                If Not IsDBNull(dbgKai.Item(CInt(CurRow), 0)) Then
                    ' dvKai(row) indexes the view by sorted position, which is the grid's row
                    ' number because the grid shows the view in that same order.
                    dvKai(CInt(CurRow)).EndEdit()
                End If
            End If

            '売りデータの最終行
            If Not dvUri.Count = 0 Then

                CurRow = dbgUri.CurrentCell.RowNumber
                If Not IsDBNull(dbgUri.Item(CInt(CurRow), 0)) Then
                    dvUri(CInt(CurRow)).EndEdit()
                End If

            End If

            ' The 売買データ commands compare every original column in their WHERE. A row changed in
            ' the data file since Fill therefore affects zero rows, and Update raises a
            ' concurrency exception, which the Catch shows.
            daBaibai.Update(BaiSet, "売買データ")
            ' Writes the 銘柄 added from the 買い grid. Rows removed from lstMei by a right-click were
            ' deleted directly in the data file and are left as they are in this table.
            daBaiMei.Update(BaiSet, "売買銘柄情報")

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

            If Not conn Is Nothing Then
                conn.Close()
            End If

            If Not daBaibai Is Nothing Then daBaibai.Dispose()
            If Not daBaiMei Is Nothing Then daBaiMei.Dispose()

            ' Because both builders assign these same four fields, they now hold the 売買銘柄情報
            ' commands; the 売買データ commands are reachable only through daBaibai.
            If Not selectcmd Is Nothing Then selectcmd.Dispose()
            If Not deletecmd Is Nothing Then deletecmd.Dispose()
            If Not insertcmd Is Nothing Then insertcmd.Dispose()
            If Not updatecmd Is Nothing Then updatecmd.Dispose()

            If Not prm Is Nothing Then prm = Nothing

            ' BaiSet is disposed last, after both Update calls have finished with it.
            If Not BaiSet Is Nothing Then BaiSet.Dispose()


        End Try

    End Sub

    ''' <summary>
    ''' Catches keys before the grids do. Enter becomes Tab; Delete removes one selected row from
    ''' whichever grid has its current row selected; F11 and F12 jump to the new-row line of the 買い
    ''' or 売り grid. Returning True marks a key as handled, and any key not handled here goes to the
    ''' base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Dim CurrentManager As CurrencyManager
        Dim objControl As Control
        Dim strMei As String
        Dim lngSelCnt As Long
        Dim lngSelLoop As Integer
        Dim intRemoveRow As Long
        Dim lngID As Long
        Dim decUri As Decimal
        Dim decRieki As Decimal

        Select Case keyData

            Case Keys.Enter

                ' SendKeys queues a Tab, so Enter moves across a row's cells like Tab and through
                ' the Tab-skipping cases of the CurrentCellChanged handlers. Returning True keeps
                ' the grid from handling Enter itself.
                SendKeys.Send("{TAB}")

                Return True

            Case Keys.Delete

                ' アクティブコントロールの取得
                objControl = Me.ActiveControl

                If Not (objControl Is Nothing) Then

                    ' フォーカスが買いデータグリッドにある時の行削除
                    If dbgKai.IsSelected(dbgKai.CurrentRowIndex) Then

                        ' The 買い grid is chosen when its current row is selected, whichever
                        ' control has focus. If it is not selected, the 売り grid is tried; if
                        ' neither qualifies, the Delete key falls through to the base class.
                        CurrentManager = CType(Me.BindingContext(dvKai), CurrencyManager)

                        lngSelCnt = 0

                        If CurrentManager.Count > 0 Then

                            ' Walks every row from the last to the first, counting selected rows.
                            ' Because the walk runs downward, intRemoveRow, strMei and lngID end
                            ' up holding the lowest selected row's values; with a single selection
                            ' that is simply the selected row.
                            For lngSelLoop = CurrentManager.Count - 1 To 0 Step -1

                                If dbgKai.IsSelected(lngSelLoop) Then

                                    lngSelCnt = lngSelCnt + 1
                                    intRemoveRow = lngSelLoop
                                    If Not IsDBNull(dbgKai.Item(lngSelLoop, 1)) Then
                                        strMei = CStr(dbgKai.Item(lngSelLoop, 1))
                                    Else
                                        strMei = ""
                                    End If
                                    ' Column 10 is the hidden ID, which is passed with the code to
                                    ' GetPriceComp after the delete.
                                    lngID = CLng(dbgKai.Item(lngSelLoop, 10))

                                End If

                            Next
                        End If

                        ' 複数行削除時にはエラーとする
                        If lngSelCnt > 1 Then

                            ' More than one selected row cancels the delete, and True is returned
                            ' so the key goes no further.
                            MessageBox.Show("同時に複数行の削除はできません。", "確認(買い）")
                            Return True

                        End If

                        ' A YesNo box returns only Yes or No, so both paths end by returning True.
                        Select Case MessageBox.Show("選択されている買いデータを削除してもよろしいいですか？", "確認(買い）", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                            Case DialogResult.No

                                Return True

                            ' RemoveAt on the CurrencyManager deletes the row through dvKai. A row
                            ' loaded from the data file is marked deleted and removed there by
                            ' daBaibai's DELETE at the next Update; a row never saved simply
                            ' disappears.
                            Case DialogResult.Yes

                                ' DELETE処理
                                CurrentManager.RemoveAt(CInt(intRemoveRow))

                                ' 画面をリフレッシュ
                                CurrentManager.Refresh()

                                ' The recalculation runs only when the deleted row had a 銘柄コード.
                                ' The removed row's ID is still passed to GetPriceComp, although
                                ' the row has already left the view.
                                If Not strMei = "" Then
                                    ' 値幅・回収率を再計算
                                    Call GetPriceComp(BaiSet, False, strMei, lngID, decRieki, decUri)

                                    ' 損益再計算
                                    Call SonReComp(BaiSet, strMei, bZeiComp)

                                End If

                                Return True

                        End Select

                    End If

                    ' 売りデータがある時のみ処理
                    If dvUri.Count <> 0 Then
                        ' フォーカスが売りデータグリッドにある時の行削除
                        If dbgUri.IsSelected(dbgUri.CurrentRowIndex) Then

                            ' Same steps for the 売り grid, reached only when that grid has rows;
                            ' its ID sits in column 17.
                            CurrentManager = CType(Me.BindingContext(dvUri), CurrencyManager)

                            lngSelCnt = 0

                            If CurrentManager.Count > 0 Then

                                For lngSelLoop = CurrentManager.Count - 1 To 0 Step -1

                                    If dbgUri.IsSelected(lngSelLoop) Then

                                        lngSelCnt = lngSelCnt + 1
                                        intRemoveRow = lngSelLoop
                                        If Not IsDBNull(dbgUri.Item(lngSelLoop, 1)) Then
                                            strMei = CStr(dbgUri.Item(lngSelLoop, 1))
                                        Else
                                            strMei = ""
                                        End If
                                        lngID = CLng(dbgUri.Item(lngSelLoop, 17))

                                    End If

                                Next
                            End If

                            ' 複数行削除時にはエラーとする
                            If lngSelCnt > 1 Then

                                MessageBox.Show("同時に複数行の削除はできません。", "確認(売り）")
                                Return True

                            End If

                            Select Case MessageBox.Show("選択されている売りデータを削除してもよろしいいですか？", "確認(売り）", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                                Case DialogResult.No

                                    Return True

                                Case DialogResult.Yes

                                    ' DELETE処理
                                    CurrentManager.RemoveAt(CInt(intRemoveRow))

                                    ' 画面をリフレッシュ
                                    CurrentManager.Refresh()

                                    If Not strMei = "" Then
                                        ' 値幅・回収率を再計算
                                        Call GetPriceComp(BaiSet, False, strMei, lngID, decRieki, decUri)

                                        ' 損益再計算
                                        Call SonReComp(BaiSet, strMei, bZeiComp)

                                    End If

                                    Return True

                            End Select

                        End If
                    End If

                End If

            Case Keys.F11

                ' F11 moves to the last existing row and sets the cell to its 約定日; the queued Down
                ' arrow then moves one row down, which from the last row is the grid's new-row
                ' line. With no rows, Down is sent right after focusing.
                If dvKai.Count <> 0 Then

                    ' 買いグリッドに移ります。
                    dbgKai.Focus()

                    ' Position is set through the form's BindingContext, the same CurrencyManager
                    ' the Delete handling uses, so the manager and the grid agree before
                    ' CurrentCell is set.
                    Me.BindingContext(dvKai).Position = dvKai.Count - 1
                    dbgKai.CurrentCell = New DataGridCell(dvKai.Count - 1, 0)

                    ' 下へ遷移
                    SendKeys.Send("{DOWN}")

                Else
                    dbgKai.Focus()

                    ' 下へ遷移
                    SendKeys.Send("{DOWN}")

                End If


                Return True

            Case Keys.F12

                ' F12 follows the same steps for the 売り grid and dvUri.
                If dvUri.Count <> 0 Then

                    ' 売りグリッドに移ります。
                    dbgUri.Focus()

                    Me.BindingContext(dvUri).Position = dvUri.Count - 1
                    dbgUri.CurrentCell = New DataGridCell(dvUri.Count - 1, 0)

                    ' 下へ遷移
                    SendKeys.Send("{DOWN}")

                Else

                    dbgUri.Focus()

                    ' 下へ遷移
                    SendKeys.Send("{DOWN}")

                End If

                Return True

        End Select

        ' Every key not returned above goes through normal handling, including Delete when neither
        ' grid's current row is selected.
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    ''' <summary>
    ''' Rebuilds both views for the 銘柄 picked in the list and rebinds the grids; entry 0 shows every
    ''' row. New DataView objects replace the old fields, so the Delete handling and the
    ''' calculations pick them up through dvKai and dvUri.
    ''' </summary>
    Private Sub lstMei_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMei.Click

        Try
            If Not IsNothing(Me.lstMei.SelectedItem) Then

                '初期化伴う処理
                If Me.lstMei.SelectedIndex <> 0 Then

                    '選択された銘柄で絞り込み
                    dvKai = New DataView(BaiSet.Tables("売買データ"), "銘柄コード='" & Mid(CStr(Me.lstMei.SelectedItem), 1, 4) & "' AND 区分=0", "約定日,ID", DataViewRowState.CurrentRows)
                    ' The filter uses the first four characters of the list entry as the code, so
                    ' an entry of 1234, Tab, name gives 銘柄コード='1234' AND 区分=1. The sort 約定日,ID
                    ' must stay the same as in CreateDataSetBaibai, because 行確定 calls Find with
                    ' those two keys in that order.
                    dvUri = New DataView(BaiSet.Tables("売買データ"), "銘柄コード='" & Mid(CStr(Me.lstMei.SelectedItem), 1, 4) & "' AND 区分=1", "約定日,ID", DataViewRowState.CurrentRows)

                Else

                    ' Index 0, the (全て) entry, keeps only the 区分 filter.
                    dvKai = New DataView(BaiSet.Tables("売買データ"), "区分=0", "約定日,ID", DataViewRowState.CurrentRows)
                    dvUri = New DataView(BaiSet.Tables("売買データ"), "区分=1", "約定日,ID", DataViewRowState.CurrentRows)
                End If

                ' グリッドにデータセットを結合
                dbgKai.DataSource = dvKai
                dbgUri.DataSource = dvUri

                If Not dvKai.Count = 0 Then
                    ' Moves each grid to its last row, which is the latest trade by 約定日 and then
                    ' ID. An empty view is left as bound.
                    dbgKai.CurrentRowIndex = dvKai.Count - 1
                End If

                If Not dvUri.Count = 0 Then
                    dbgUri.CurrentRowIndex = dvUri.Count - 1
                End If

            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' A right-click on any entry except (全て) asks for confirmation, then deletes that code from
    ''' 売買銘柄情報 in the data file with a direct SQL statement and drops it from the list. 売買データ rows
    ''' are untouched, and BaiSet's copy of 売買銘柄情報 is left unchanged.
    ''' </summary>
    Private Sub lstMei_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstMei.MouseDown

        Dim strSQL As String
        Dim retValue As DialogResult

        Try
            If e.Button = MouseButtons.Right Then
                '銘柄リストボックス右クリック！！
                If Me.lstMei.SelectedIndex <> 0 Then

                    '選択されている銘柄リストから削除しますか
                    retValue = MessageBox.Show(CStr(Me.lstMei.SelectedItem & "をリストから削除します。よろしいですか（売買データは削除されません）"), "リスト銘柄削除", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If retValue = DialogResult.Yes Then
                        ' 銘柄を削除する処理
                        strSQL = "DELETE 売買銘柄情報.* FROM 売買銘柄情報 WHERE 銘柄コード='" & Replace(Mid(CStr(Me.lstMei.SelectedItem), 1, 4), "'", "''") & "';"
                        ' Replace doubles any single quote so the code stays a single SQL string
                        ' literal. The SelectedIndex used is whichever entry is selected when the
                        ' button goes down.
                        clsAccessData.executeBySQL(strSQL)
                        ' RemoveAt uses the same SelectedIndex as the SQL did. The views stay
                        ' filtered on the removed code until another entry is clicked.
                        Me.lstMei.Items.RemoveAt(Me.lstMei.SelectedIndex)
                    End If
                End If
            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

        End Try

    End Sub

    '----------------------------------------------------------------
    '処理　　：データグリッドのテーブルスタイル作成"Set_DataGridTableStyle"
    '機能　　：該当データグリッドの列(Column)の作成及び、表示設定を行う。
    '        ：列に関しては、データグリッド用データテーブル列に関するプロ
    '        ：パティを設定しておき、データグリッドへバインドさせる
    '備考　　：データグリッドのみならず、データウィンドウにおいても、表示
    '        ：に対して有効性を有する。
    '-----------------------------------------------------------------
    Private Sub Set_DataGridTableStyle()

        ' The order in which columns are added fixes the column numbers every other method passes
        ' to Item. In the 買い style, 3 is 株数, 4 単価, 5 手数料, 6 金額, 8 区分, 9 約定金額 and 10 ID. In the 売り
        ' style, 5 is 約定金額, 6 手数料, 7 金額, 8 to 14 the computed results, 16 区分 and 17 ID. Inserting
        ' or reordering a column shifts all of these.
        Dim objTextBoxColumn As System.Windows.Forms.DataGridTextBoxColumn
        Dim objMyColorColumn As MyColorColumn
        Dim objDataGridTableStyle As System.Windows.Forms.DataGridTableStyle
        Dim tb As TextBox

        Try

            '買いグリッドスタイルオブジェクト作成
            objDataGridTableStyle = New System.Windows.Forms.DataGridTableStyle

            'DataGridTableStyle オブジェクトの属性値を設定
            objDataGridTableStyle.MappingName = "売買データ"
            objDataGridTableStyle.HeaderBackColor = Color.FromArgb(153, 204, 204)
            objDataGridTableStyle.HeaderForeColor = Color.FromArgb(0, 0, 255)
            objDataGridTableStyle.RowHeaderWidth = 20

            '約定日(0)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "約定日"
            objTextBoxColumn.HeaderText = "約定日"
            ' Format changes only how the Date value is displayed, year first with slashes; the
            ' stored value stays a Date.
            objTextBoxColumn.Format = "yyyy/MM/dd"
            objTextBoxColumn.Alignment = HorizontalAlignment.Center
            objTextBoxColumn.Width = 75
            ' An empty NullText shows a null 約定日 as blank; the DBNull checks in the
            ' CurrentCellChanged handlers test the underlying value, not this text.
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 0
            tb = objTextBoxColumn.TextBox
            ' The handler is attached to the column's edit box. Every 約定日 cell of the 買い grid
            ' shares this one TextBox, so the handler reads the grid's current cell to find the
            ' row being edited.
            AddHandler tb.Validating, AddressOf tbKaiDate_Validating
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            ' Set to Nothing after each Add, so the Finally disposes only a column that failed
            ' before it was added.
            objTextBoxColumn = Nothing

            '銘柄コード(1)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "銘柄コード"
            objTextBoxColumn.HeaderText = "銘柄ｺｰﾄﾞ"
            objTextBoxColumn.Alignment = HorizontalAlignment.Center
            objTextBoxColumn.Width = 68
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 1
            tb = objTextBoxColumn.TextBox
            ' tbKaiMeiCd_Validating looks the typed code up in 銘柄マスタ and fills 銘柄名 from it.
            AddHandler tb.Validating, AddressOf tbKaiMeiCd_Validating
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '銘柄名(2)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "銘柄名"
            objTextBoxColumn.HeaderText = "銘柄名"
            objTextBoxColumn.Width = 150
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabStop = False
            objTextBoxColumn.TextBox.TabIndex = 2
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '株数(3)
            objTextBoxColumn = New MyColorColumn
            ' A MyColorColumn held in the DataGridTextBoxColumn variable. Only base-column
            ' properties are set through it, so 株数, 単価 and 手数料 get no ColBackColor.
            objTextBoxColumn.MappingName = "株数"
            objTextBoxColumn.HeaderText = "株数"
            objTextBoxColumn.Format = "#,##0"
            objTextBoxColumn.Alignment = HorizontalAlignment.Right
            objTextBoxColumn.Width = 75
            ' CType(0, String) is the text 0. A null amount is displayed as 0 while the cell still
            ' holds DBNull, which is why the handlers turn DBNull into 0 before comparing.
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 3
            tb = objTextBoxColumn.TextBox
            AddHandler tb.KeyPress, AddressOf tbKaiSuu_KeyPress
            '３：追加したﾃｰﾌﾞﾙｽﾀｲﾙ(各列の属性を定義したオブジェクト)
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            '４：オブジェクトの初期化
            objTextBoxColumn = Nothing

            '単価(4)
            objTextBoxColumn = New MyColorColumn
            objTextBoxColumn.MappingName = "単価"
            objTextBoxColumn.HeaderText = "単価"
            objTextBoxColumn.Format = "#,##0"
            objTextBoxColumn.Alignment = HorizontalAlignment.Right
            objTextBoxColumn.Width = 75
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 4
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '手数料(5)
            objTextBoxColumn = New MyColorColumn
            objTextBoxColumn.MappingName = "手数料"
            objTextBoxColumn.HeaderText = "手数料"
            objTextBoxColumn.Format = "#,##0"
            objTextBoxColumn.Alignment = HorizontalAlignment.Right
            objTextBoxColumn.Width = 75
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 5
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '金額(6)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "金額"
            objMyColorColumn.HeaderText = "金額"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 75
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            ' ColBackColor is set only through the variable typed as MyColorColumn, because
            ' DataGridTextBoxColumn has no such property.
            objMyColorColumn.ColBackColor = Color.FromArgb(210, 255, 255)
            objMyColorColumn.TextBox.TabIndex = 6
            objMyColorColumn.TextBox.TabStop = False
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            'メモ欄(7)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "メモ欄"
            objTextBoxColumn.HeaderText = "メモ欄"
            objTextBoxColumn.Width = 160
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 7
            '３：追加したﾃｰﾌﾞﾙｽﾀｲﾙ(各列の属性を定義したオブジェクト)
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            '４：オブジェクトの初期化
            objTextBoxColumn = Nothing

            '区分(8)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "区分"
            objTextBoxColumn.HeaderText = "区分"
            ' Width 0 hides 区分, but it still holds column number 8, so a cell move can land on it;
            ' dbgKai_CurrentCellChanged sends Tab when that happens.
            objTextBoxColumn.Width = 0
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.TabIndex = 8
            objTextBoxColumn.TextBox.TabStop = False
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '約定金額(9)
            objTextBoxColumn = New MyColorColumn
            objTextBoxColumn.MappingName = "約定金額"
            objTextBoxColumn.HeaderText = "約定金額"
            ' 約定金額 is hidden in the 買い grid but is still written at column 9 by 購入価額算出.
            objTextBoxColumn.Width = 0
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.TabIndex = 9
            objTextBoxColumn.TextBox.TabStop = False
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            'ID(10)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "ID"
            objTextBoxColumn.HeaderText = "ID"
            ' ID has no NullText. A new row shows the AutoIncrement value that the ID column from
            ' CreateDataSetBaibai gives it.
            objTextBoxColumn.Width = 0
            objTextBoxColumn.TextBox.TabIndex = 10
            objTextBoxColumn.TextBox.TabStop = False
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            dbgKai.TableStyles.Add(objDataGridTableStyle)
            dbgKai.CaptionBackColor = Color.FromArgb(153, 204, 204)
            objDataGridTableStyle = Nothing

            '売りグリッドスタイルオブジェクト作成
            objDataGridTableStyle = New System.Windows.Forms.DataGridTableStyle

            'DataGridTableStyle オブジェクトの属性値を設定
            objDataGridTableStyle.MappingName = "売買データ"
            objDataGridTableStyle.HeaderBackColor = Color.FromArgb(255, 113, 0)
            objDataGridTableStyle.HeaderForeColor = Color.White
            objDataGridTableStyle.RowHeaderWidth = 20

            '約定日(0)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "約定日"
            objTextBoxColumn.HeaderText = "約定日"
            objTextBoxColumn.Format = "yyyy/MM/dd"
            objTextBoxColumn.Alignment = HorizontalAlignment.Center
            objTextBoxColumn.Width = 75
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 0
            tb = objTextBoxColumn.TextBox
            ' These are the 売り counterparts of the 買い handlers; they read dbgUri's current cell.
            AddHandler tb.Validating, AddressOf tbUriDate_Validating
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '銘柄コード(1)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "銘柄コード"
            objTextBoxColumn.HeaderText = "銘柄ｺｰﾄﾞ"
            objTextBoxColumn.Alignment = HorizontalAlignment.Center
            objTextBoxColumn.Width = 65
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 1
            tb = objTextBoxColumn.TextBox
            AddHandler tb.Validating, AddressOf tbUriMeiCd_Validating
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '銘柄名(2)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "銘柄名"
            objTextBoxColumn.HeaderText = "銘柄名"
            objTextBoxColumn.Width = 75
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 2
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '株数(3)
            objTextBoxColumn = New MyColorColumn
            objTextBoxColumn.MappingName = "株数"
            objTextBoxColumn.HeaderText = "株数"
            objTextBoxColumn.Format = "#,##0"
            objTextBoxColumn.Alignment = HorizontalAlignment.Right
            objTextBoxColumn.Width = 50
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 3
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '単価(4)
            objTextBoxColumn = New MyColorColumn
            objTextBoxColumn.MappingName = "単価"
            ' Bound to 単価 but headed 譲渡単価. The header is for display only; the code still reaches
            ' the column as number 4.
            objTextBoxColumn.HeaderText = "譲渡単価"
            objTextBoxColumn.Format = "#,##0"
            objTextBoxColumn.Alignment = HorizontalAlignment.Right
            objTextBoxColumn.Width = 55
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 4
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '約定金額(5)
            objTextBoxColumn = New MyColorColumn
            ' Visible here at column 5, unlike in the 買い grid, and written by 約定受渡金額算出 as 株数 × 単価.
            objTextBoxColumn.MappingName = "約定金額"
            objTextBoxColumn.HeaderText = "約定金額"
            objTextBoxColumn.Format = "#,##0"
            objTextBoxColumn.Alignment = HorizontalAlignment.Right
            objTextBoxColumn.Width = 75
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 5
            '３：追加したﾃｰﾌﾞﾙｽﾀｲﾙ(各列の属性を定義したオブジェクト)
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            '４：オブジェクトの初期化
            objTextBoxColumn = Nothing

            '手数料(6)
            objTextBoxColumn = New MyColorColumn
            objTextBoxColumn.MappingName = "手数料"
            objTextBoxColumn.HeaderText = "手数料"
            objTextBoxColumn.Format = "#,##0"
            objTextBoxColumn.Alignment = HorizontalAlignment.Right
            objTextBoxColumn.Width = 55
            objTextBoxColumn.NullText = CType(0, String)
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 6
            '３：追加したﾃｰﾌﾞﾙｽﾀｲﾙ(各列の属性を定義したオブジェクト)
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            '４：オブジェクトの初期化
            objTextBoxColumn = Nothing

            '金額(7)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "金額"
            ' Bound to 金額 but headed 受渡金額. For a sale, 約定受渡金額算出 stores 約定金額 minus 手数料 here,
            ' whereas for a purchase 購入価額算出 stores 約定金額 plus 手数料 in the same 金額 column.
            objMyColorColumn.HeaderText = "受渡金額"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 75
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(255, 255, 210)
            objMyColorColumn.TextBox.TabIndex = 7
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            '取得単価(8)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "取得単価"
            objMyColorColumn.HeaderText = "取得単価"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 55
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(210, 255, 255)
            objMyColorColumn.TextBox.TabIndex = 8
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            '取得価額(9)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "取得価額"
            objMyColorColumn.HeaderText = "取得価額"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 75
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(210, 255, 255)
            objMyColorColumn.TextBox.TabIndex = 9
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            '譲渡損益(10)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "譲渡損益"
            objMyColorColumn.HeaderText = "譲渡損益"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 65
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(202, 255, 202)
            objMyColorColumn.TextBox.TabIndex = 10
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            '所得税(11)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "所得税"
            objMyColorColumn.HeaderText = "所得税"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 53
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(202, 255, 202)
            objMyColorColumn.TextBox.TabIndex = 11
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            '住民税(12)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "住民税"
            objMyColorColumn.HeaderText = "住民税"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 53
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(202, 255, 202)
            objMyColorColumn.TextBox.TabIndex = 12
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            '実損益(13)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "実損益"
            objMyColorColumn.HeaderText = "実損益"
            objMyColorColumn.Format = "#,##0"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 65
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(202, 255, 202)
            objMyColorColumn.TextBox.TabIndex = 13
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            '回収率(14)
            objMyColorColumn = New MyColorColumn
            objMyColorColumn.MappingName = "回収率"
            objMyColorColumn.HeaderText = "回収率"
            ' Format 0.0% multiplies by 100 for display, so a stored 0.15 shows as 15.0%; 実損益算出
            ' therefore stores a plain ratio.
            objMyColorColumn.Format = "0.0%"
            objMyColorColumn.Alignment = HorizontalAlignment.Right
            objMyColorColumn.Width = 55
            objMyColorColumn.NullText = CType(0, String)
            objMyColorColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objMyColorColumn.ColBackColor = Color.FromArgb(202, 255, 202)
            objMyColorColumn.TextBox.TabIndex = 14
            objDataGridTableStyle.GridColumnStyles.Add(objMyColorColumn)
            objMyColorColumn = Nothing

            'メモ欄(15)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "メモ欄"
            objTextBoxColumn.HeaderText = "メモ欄"
            objTextBoxColumn.Width = 150
            objTextBoxColumn.NullText = ""
            objTextBoxColumn.TextBox.BackColor = Color.FromArgb(164, 255, 164)
            objTextBoxColumn.TextBox.TabIndex = 15
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            '区分(16)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "区分"
            objTextBoxColumn.HeaderText = "区分"
            objTextBoxColumn.Width = 0
            ' NullText 1 only displays 1 for a null 区分. The value itself is set by
            ' dbgUri_CurrentCellChanged and tbUriMeiCd_Validating.
            objTextBoxColumn.NullText = CType(1, String)
            objTextBoxColumn.TextBox.TabIndex = 16
            objTextBoxColumn.TextBox.TabStop = False
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            'ID(17)
            objTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            objTextBoxColumn.MappingName = "ID"
            objTextBoxColumn.HeaderText = "ID"
            objTextBoxColumn.Width = 0
            objTextBoxColumn.TextBox.TabIndex = 17
            objTextBoxColumn.TextBox.TabStop = False
            objDataGridTableStyle.GridColumnStyles.Add(objTextBoxColumn)
            objTextBoxColumn = Nothing

            dbgUri.TableStyles.Add(objDataGridTableStyle)
            objDataGridTableStyle = Nothing
            dbgUri.CaptionBackColor = Color.FromArgb(255, 113, 0)

        Catch exc As Exception

            MessageBox.Show(exc.Message)
            ' Rethrown, so Load's Catch shows the message a second time before rethrowing once
            ' more.
            Throw New Exception(exc.ToString)

        Finally

            ' After a normal run every variable is Nothing and nothing is disposed. After an
            ' exception, the style or column that was being built when it happened is disposed.
            If Not objDataGridTableStyle Is Nothing Then objDataGridTableStyle.Dispose()
            If Not objTextBoxColumn Is Nothing Then objTextBoxColumn.Dispose()
            If Not objMyColorColumn Is Nothing Then objMyColorColumn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Fills the computed columns of a 売り row from its 株数, 単価 and 手数料. For example, 100 shares at
    ''' 1,500 with a 500 fee give 約定金額 150,000 in column 5 and 受渡金額 149,500 in column 7. Only when
    ''' column 7 is non-zero does it go on to 取得単価価額算出, 所得税住民税算出 and 実損益算出, in that order, since
    ''' each reads what the previous one wrote. iRow is ByRef, so a row move found by 行確定 reaches
    ''' the caller.
    ''' </summary>
    Private Function 約定受渡金額算出(ByRef iRow As Long)

        Try

            '金額①
            dbgUri.Item(CInt(iRow), 5) = dbgUri.Item(CInt(iRow), 3) * dbgUri.Item(CInt(iRow), 4)

            '金額②
            dbgUri.Item(CInt(iRow), 7) = (dbgUri.Item(CInt(iRow), 3) * dbgUri.Item(CInt(iRow), 4)) - dbgUri.Item(CInt(iRow), 6)

            ' A zero 受渡金額, for example 0 shares and no fee, stops here, so the acquisition, tax
            ' and 実損益 columns keep their earlier values.
            If dbgUri.Item(CInt(iRow), 7) <> 0 Then

                '取得単価
                '取得価額
                Call 取得単価価額算出(iRow)

                '所得税
                '住民税
                Call 所得税住民税算出(iRow)

                '実損益
                Call 実損益算出(iRow)

            End If

        Catch exc As Exception

            ' Shown and then rethrown; the CurrentCellChanged and Validating callers catch it and
            ' show it again.
            MessageBox.Show(exc.Message)
            Throw New Exception(exc.ToString)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Commits the 売り row, calls GetPriceComp, and stores the values left in decRieki and decDaika
    ''' as 取得単価 (8) and 取得価額 (9). 譲渡損益 (10) is then 受渡金額 minus 取得価額; for example, 149,500 − 130,000
    ''' = 19,500.
    ''' </summary>
    Private Function 取得単価価額算出(ByRef iRow As Long)

        Dim decRieki As Decimal
        Dim decDaika As Decimal

        Try

            If dbgUri.Item(CInt(iRow), 7) <> 0 Then

                If dvUri.Count <> 0 Then
                    ' 行確定 commits the row and returns its place in the sorted view. iRow is
                    ' replaced, and because it is ByRef the caller's row number changes too, so
                    ' the writes below and the later tax and 実損益 steps reach the row at its new
                    ' place.
                    iRow = 行確定(dbgUri, dvUri, iRow)
                End If

                '値幅、損益計算
                Call GetPriceComp(BaiSet, False, CStr(dbgUri.Item(CInt(iRow), 1)), CLng(dbgUri.Item(CInt(iRow), 17)), decRieki, decDaika)

                ' データグリッドにセット
                dbgUri.Item(CInt(iRow), 8) = decRieki
                dbgUri.Item(CInt(iRow), 9) = decDaika

                ' 譲渡損益 = 金額② - 取得価額
                dbgUri.Item(CInt(iRow), 10) = dbgUri.Item(CInt(iRow), 7) - dbgUri.Item(CInt(iRow), 9)

            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)
            Throw New Exception(exc.ToString)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' With bZeiComp True, TransTaxComp gets the row's 約定日 and 譲渡損益, and the values left in
    ''' decShotoku and decJyoto become 所得税 (11) and 住民税 (12). With bZeiComp False both become 0, so
    ''' 実損益 equals 譲渡損益. iRow is ByVal here and already holds the place updated by 取得単価価額算出.
    ''' </summary>
    Private Function 所得税住民税算出(ByVal iRow As Long)

        Dim intRet As Integer

        Dim decJyoto As Decimal
        Dim decShotoku As Decimal

        Try

            If bZeiComp Then
                ' *** 所得税、住民税計算 ***
                If Not IsDBNull(dbgUri.Item(CInt(iRow), 7)) Then

                    ' 譲渡損益計算処理サブルーチン呼び出し
                    intRet = TransTaxComp(CDate(dbgUri.Item(CInt(iRow), 0)), CDec(dbgUri.Item(CInt(iRow), 10)), decShotoku, decJyoto)

                    dbgUri.Item(CInt(iRow), 11) = decShotoku

                    dbgUri.Item(CInt(iRow), 12) = decJyoto

                End If
            Else

                dbgUri.Item(CInt(iRow), 11) = 0
                dbgUri.Item(CInt(iRow), 12) = 0

            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)
            Throw New Exception(exc.ToString)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' 実損益 (13) is 譲渡損益 minus both taxes, and 回収率 (14) is 実損益 divided by 取得価額 when 取得価額 is
    ''' positive. For example, 19,500 with taxes of 0 and 0 gives 19,500, and 19,500 over 130,000
    ''' gives 0.15, displayed as 15.0%.
    ''' </summary>
    Private Function 実損益算出(ByVal iRow As Long)

        Try

            If Not IsDBNull(dbgUri.Item(CInt(iRow), 7)) Then

                ' *** 実損益を計算 ***
                ' 実損益 = 譲渡損益 - 所得税 - 住民税
                dbgUri.Item(CInt(iRow), 13) = dbgUri.Item(CInt(iRow), 10) - dbgUri.Item(CInt(iRow), 11) - dbgUri.Item(CInt(iRow), 12)

                ' When 取得価額 is 0 or less the division is skipped and 回収率 keeps its earlier value,
                ' which for a new row is 0 from the column default.
                If dbgUri.Item(CInt(iRow), 9) > 0 Then
                    ' 回収率を計算

                    ' 回収率 = 実損益 / 取得価額
                    dbgUri.Item(CInt(iRow), 14) = dbgUri.Item(CInt(iRow), 13) / dbgUri.Item(CInt(iRow), 9)

                End If

            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)
            Throw New Exception(exc.ToString)

        Finally

        End Try


    End Function

    ''' <summary>
    ''' Saves 売買データ, then opens frmToriHistory for the 銘柄 selected in lstMei, in the same sequence
    ''' as btnToriHistory_Click. Only 売買データ is written here, so 銘柄 added to 売買銘柄情報 wait until the
    ''' form closes.
    ''' </summary>
    Private Sub mnuMenuTriHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuTriHistory.Click

        ' Created before the Try; if the save fails, the form is never shown.
        Dim frm As New frmToriHistory

        Try

            conn = clsAccessData.getSqlConn()

            If dvKai.Count <> 0 Then

                If Not IsDBNull(dbgKai.Item(dbgKai.CurrentCell.RowNumber, 0)) Then

                    ' As in frmInputBai_Closed, each grid's current row is committed only when its
                    ' 約定日 is set.
                    dvKai(dbgKai.CurrentCell.RowNumber).EndEdit()

                End If
            End If

            '売りデータの最終行
            If Not dvUri.Count = 0 Then

                If Not IsDBNull(dbgUri.Item(dbgUri.CurrentCell.RowNumber, 0)) Then

                    dvUri(dbgUri.CurrentCell.RowNumber).EndEdit()

                End If
            End If

            ' By default the adapter accepts each row it writes, so rows saved here become
            ' Unchanged and a later save sends only what changes afterwards.
            daBaibai.Update(BaiSet, "売買データ")

            ' With the (全て) entry selected, this passes 0000, the first four characters of that
            ' entry.
            frm.plMeiCode = Mid(CStr(Me.lstMei.SelectedItem), 1, 4)

            ' Show is modeless, so this form stays open and editable while frmToriHistory is
            ' shown.
            frm.Show()

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

            If Not conn Is Nothing Then
                conn.Close()
            End If

        End Try


    End Sub

    Private Sub mnuMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Builds daBaibai with hand-written SELECT, DELETE, INSERT and UPDATE commands, prepares the
    ''' 売買データ table with its ID key, fills it, and binds dvKai and dvUri to the two grids. OleDb
    ''' binds the ? markers by position, so each Parameters list must follow its markers' order
    ''' exactly; the ParameterName values, all starting with Original_, play no part in the
    ''' matching.
    ''' </summary>
    Private Sub CreateDataSetBaibai()

        Dim strSQL As String
        Dim tblColumnId As System.Data.DataColumn

        Try

            ' Every command below is built on this connection object. Fill and Update open it
            ' themselves when it is closed and close it again afterwards.
            conn = clsAccessData.getSqlConn()

            'アダプタオブジェクトの生成
            daBaibai = New System.Data.OleDb.OleDbDataAdapter

            ' 売買データテーブルのコマンドオブジェクトの作成

            ' *** SELECTコマンドオブジェクト生成 ***
            strSQL = "SELECT 売買データ.* "
            strSQL = strSQL & "FROM [売買データ] "
            ' Sorted by 約定日 and ID, the same keys the two views sort on.
            strSQL = strSQL & "ORDER BY 約定日, ID;"
            selectcmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            selectcmd.CommandTimeout = 15
            daBaibai.SelectCommand = selectcmd


            ' *** DELETEコマンドオブジェクト生成 ***
            strSQL = "DELETE FROM [売買データ] "
            ' Each column test reads col =? OR ? IS NULL AND col IS NULL. Because AND binds
            ' tighter than OR, this means col =? OR (? IS NULL AND col IS NULL), so a null
            ' original value matches a null column. The DELETE takes 39 markers: one for ID, then
            ' two for each of 19 columns, each pair filled from the same Original value.
            strSQL = strSQL & "WHERE (ID =?) AND (区分 =? OR ? IS NULL AND 区分 IS NULL) AND "
            strSQL = strSQL & "(約定日 =? OR ? IS NULL AND 約定日 IS NULL) AND "
            strSQL = strSQL & "(銘柄コード =? OR ? IS NULL AND 銘柄コード IS NULL) AND "
            strSQL = strSQL & "(銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND "
            strSQL = strSQL & "(株数 =? OR ? IS NULL AND 株数 IS NULL) AND "
            strSQL = strSQL & "(単価 =? OR ? IS NULL AND 単価 IS NULL) AND "
            strSQL = strSQL & "(約定金額 =? OR ? IS NULL AND 約定金額 IS NULL) AND "
            strSQL = strSQL & "(手数料 =? OR ? IS NULL AND 手数料 IS NULL) AND "
            strSQL = strSQL & "(金額 =? OR ? IS NULL AND 金額 IS NULL) AND "
            strSQL = strSQL & "(取得単価 =? OR ? IS NULL AND 取得単価 IS NULL) AND "
            strSQL = strSQL & "(取得価額 =? OR ? IS NULL AND 取得価額 IS NULL) AND "
            strSQL = strSQL & "(譲渡損益 =? OR ? IS NULL AND 譲渡損益 IS NULL) AND "
            strSQL = strSQL & "(所得税 =? OR ? IS NULL AND 所得税 IS NULL) AND "
            strSQL = strSQL & "(住民税 =? OR ? IS NULL AND 住民税 IS NULL) AND "
            strSQL = strSQL & "(実損益 =? OR ? IS NULL AND 実損益 IS NULL) AND "
            strSQL = strSQL & "(値幅 =? OR ? IS NULL AND 値幅 IS NULL) AND "
            strSQL = strSQL & "(回収率 =? OR ? IS NULL AND 回収率 IS NULL) AND "
            strSQL = strSQL & "(メモ欄 =? OR ? IS NULL AND メモ欄 IS NULL) AND "
            strSQL = strSQL & "(登録日時 =? OR ? IS NULL AND 登録日時 IS NULL);"

            ' If any column was changed in the data file since Fill, the WHERE matches nothing,
            ' zero rows are affected, and Update reports a concurrency error instead of deleting.
            deletecmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            deletecmd.CommandTimeout = 15
            daBaibai.DeleteCommand = deletecmd

            ' The first of 39 parameters, added in the order of the ? markers: Original_ID, then
            ' each column twice (区分 and 区分1, 約定日 and 約定日1, and so on through 登録日時1).
            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_ID"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "ID"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_区分"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "区分"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_区分1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "区分"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定日"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "約定日"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定日1"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "約定日"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_株数"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "株数"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_株数1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "株数"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_単価1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "約定金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定金額1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "約定金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_手数料"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "手数料"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_手数料1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "手数料"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_金額1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得単価1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得価額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得価額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得価額1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得価額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_譲渡損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "譲渡損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_譲渡損益1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "譲渡損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_所得税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_所得税1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_住民税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_住民税1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_実損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "実損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_実損益1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "実損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_値幅"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "値幅"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_値幅1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "値幅"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_回収率"
            ' 回収率 is sent as Single, in the WHERE pairs here and in the INSERT and UPDATE values
            ' below.
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "回収率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_回収率1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "回収率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_メモ欄"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_メモ欄1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_登録日時"
            prm.OleDbType = System.Data.OleDb.OleDbType.Date
            prm.SourceColumn = "登録日時"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_登録日時1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Date
            prm.SourceColumn = "登録日時"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.DeleteCommand.Parameters.Add(prm)


            ' *** INSERTコマンドオブジェクト生成 ***
            strSQL = "INSERT INTO 売買データ "
            ' ID is left out of the column list, so the data file assigns it; daBaibai_RowUpdated
            ' reads that value back after each insert.
            strSQL = strSQL & "(区分, 約定日, [銘柄コード], 銘柄名, 株数, 単価, 約定金額, 手数料, "
            strSQL = strSQL & "金額, 取得単価, 取得価額, 譲渡損益, 所得税, 住民税, 実損益, 値幅, "
            strSQL = strSQL & "回収率, [メモ欄], 登録日時) "
            ' 19 columns and 19 markers, filled in order from the parameters below with each row's
            ' Current values.
            strSQL = strSQL & "VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?);"

            insertcmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            insertcmd.CommandTimeout = 15
            daBaibai.InsertCommand = insertcmd

            ' Named Original_ like the DELETE parameters but read with SourceVersion Current; only
            ' the position counts.
            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_区分"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "区分"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter
            prm.ParameterName = "Original_約定日"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "約定日"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_株数"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "株数"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "単価"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "約定金額"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_手数料"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "手数料"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "金額"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得単価"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得価額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得価額"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_譲渡損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "譲渡損益"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_所得税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_住民税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_実損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "実損益"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_値幅"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "値幅"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_回収率"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "回収率"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_メモ欄"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_登録日時"
            prm.OleDbType = System.Data.OleDb.OleDbType.Date
            prm.SourceColumn = "登録日時"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.InsertCommand.Parameters.Add(prm)


            ' *** UPDATEコマンドオブジェクト生成 ***
            strSQL = "UPDATE 売買データ "
            ' 58 markers in all: the 19 SET values from Current versions, then Original_ID and the
            ' same 38 WHERE markers as the DELETE, from Original versions.
            strSQL = strSQL & "SET 区分 =?, 約定日 =?, 銘柄コード =?, 銘柄名 =?, "
            strSQL = strSQL & "株数 =?, 単価 =?, 約定金額 =?, 手数料 =? , 金額 =?, "
            strSQL = strSQL & "取得単価 =?, 取得価額 =?, 譲渡損益 =?, 所得税 =? , 住民税 =?, "
            strSQL = strSQL & "実損益 =?, 値幅 =?, 回収率 =?, メモ欄 =?, 登録日時 =? "
            strSQL = strSQL & "WHERE (ID =?) AND (区分 =? OR ? IS NULL AND 区分 IS NULL) AND "
            strSQL = strSQL & "(約定日 =? OR ? IS NULL AND 約定日 IS NULL) AND "
            strSQL = strSQL & "(銘柄コード =? OR ? IS NULL AND 銘柄コード IS NULL) AND "
            strSQL = strSQL & "(銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND "
            strSQL = strSQL & "(株数 =? OR ? IS NULL AND 株数 IS NULL) AND "
            strSQL = strSQL & "(単価 =? OR ? IS NULL AND 単価 IS NULL) AND "
            strSQL = strSQL & "(約定金額 =? OR ? IS NULL AND 約定金額 IS NULL) AND "
            strSQL = strSQL & "(手数料 =? OR ? IS NULL AND 手数料 IS NULL) AND "
            strSQL = strSQL & "(金額 =? OR ? IS NULL AND 金額 IS NULL) AND "
            strSQL = strSQL & "(取得単価 =? OR ? IS NULL AND 取得単価 IS NULL) AND "
            strSQL = strSQL & "(取得価額 =? OR ? IS NULL AND 取得価額 IS NULL) AND "
            strSQL = strSQL & "(譲渡損益 =? OR ? IS NULL AND 譲渡損益 IS NULL) AND "
            strSQL = strSQL & "(所得税 =? OR ? IS NULL AND 所得税 IS NULL) AND "
            strSQL = strSQL & "(住民税 =? OR ? IS NULL AND 住民税 IS NULL) AND "
            strSQL = strSQL & "(実損益 =? OR ? IS NULL AND 実損益 IS NULL) AND "
            strSQL = strSQL & "(値幅 =? OR ? IS NULL AND 値幅 IS NULL) AND "
            strSQL = strSQL & "(回収率 =? OR ? IS NULL AND 回収率 IS NULL) AND "
            strSQL = strSQL & "(メモ欄 =? OR ? IS NULL AND メモ欄 IS NULL) AND "
            strSQL = strSQL & "(登録日時 =? OR ? IS NULL AND 登録日時 IS NULL);"

            updatecmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            updatecmd.CommandTimeout = 15
            daBaibai.UpdateCommand = updatecmd

            ' The first of the 19 SET parameters, added in the order of the SET list.
            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_区分"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "区分"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter
            prm.ParameterName = "Original_約定日"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "約定日"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_株数"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "株数"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "単価"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "約定金額"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_手数料"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "手数料"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "金額"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得単価"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得価額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得価額"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_譲渡損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "譲渡損益"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_所得税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_住民税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_実損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "実損益"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_値幅"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "値幅"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_回収率"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "回収率"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_メモ欄"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_登録日時"
            prm.OleDbType = System.Data.OleDb.OleDbType.Date
            prm.SourceColumn = "登録日時"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaibai.UpdateCommand.Parameters.Add(prm)


            ' From here on the parameters fill the WHERE, starting with ID. They read Original
            ' versions, so a row whose 約定日 or amounts were edited still matches the record as it
            ' was loaded.
            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_ID"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "ID"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_区分"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "区分"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_区分1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "区分"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定日"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "約定日"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定日1"
            prm.OleDbType = System.Data.OleDb.OleDbType.DBDate
            prm.SourceColumn = "約定日"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_株数"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "株数"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_株数1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Integer
            prm.SourceColumn = "株数"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_単価1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "約定金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_約定金額1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "約定金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_手数料"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "手数料"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_手数料1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "手数料"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_金額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_金額1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "金額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得単価"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得単価1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得単価"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得価額"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得価額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_取得価額1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "取得価額"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_譲渡損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "譲渡損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_譲渡損益1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "譲渡損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_所得税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_所得税1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "所得税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_住民税"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_住民税1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "住民税"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_実損益"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "実損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_実損益1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "実損益"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_値幅"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "値幅"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_値幅1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Currency
            prm.SourceColumn = "値幅"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_回収率"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "回収率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_回収率1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Single
            prm.SourceColumn = "回収率"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_メモ欄"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_メモ欄1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarWChar
            prm.SourceColumn = "メモ欄"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_登録日時"
            prm.OleDbType = System.Data.OleDb.OleDbType.Date
            prm.SourceColumn = "登録日時"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_登録日時1"
            prm.OleDbType = System.Data.OleDb.OleDbType.Date
            prm.SourceColumn = "登録日時"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaibai.UpdateCommand.Parameters.Add(prm)

            ' The table and its ID key are created before Fill, and Fill adds the remaining
            ' columns from the SELECT. The primary key lets Fill match rows by ID. AutoIncrement
            ' gives each new grid row a non-null local ID, above any ID of the data file, until
            ' daBaibai_RowUpdated puts the data file's own ID in its place. The delete handling and
            ' GetPriceComp read that ID from the hidden grid column.
            dtTable = BaiSet.Tables.Add("売買データ")

            'オートナンバーキー項目の設定
            tblColumnId = dtTable.Columns.Add("ID", System.Type.GetType("System.Int32"))
            dtTable.PrimaryKey = New DataColumn() {tblColumnId}
            tblColumnId.AutoIncrement = True
            ' The seed uses integer division: 2147483647 \ 2 = 1073741823. As long as every loaded
            ' ID is below that, the first row added on a grid gets ID 1073741823 and the next gets
            ' 1073741824.
            tblColumnId.AutoIncrementSeed = Integer.MaxValue \ 2

            'DataSet 内部の DataTable オブジェクト
            daBaibai.Fill(BaiSet, "売買データ")

            ' 買いグリッドにデータセットを結合
            dvKai = New DataView(BaiSet.Tables("売買データ"), "区分=0", "約定日,ID", DataViewRowState.CurrentRows)
            dbgKai.DataSource = dvKai

            If Not dvKai.Count = 0 Then
                ' Puts the grid on its last row, the latest trade by 約定日 and then ID; an empty
                ' view keeps its default position.
                Me.BindingContext(dvKai).Position = dvKai.Count - 1
            End If

            ' 売りグリッドにデータセットを結合
            dvUri = New DataView(BaiSet.Tables("売買データ"), "区分=1", "約定日,ID", DataViewRowState.CurrentRows)
            dbgUri.DataSource = dvUri

            If Not dvUri.Count = 0 Then
                Me.BindingContext(dvUri).Position = dvUri.Count - 1
            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)
            Throw New Exception(exc.ToString)

        Finally

            If Not conn Is Nothing Then
                conn.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' A trade just inserted takes the ID that the data file gave it, so that a later UPDATE or
    ''' DELETE in the same session (after a save through 取引履歴) finds its row.
    ''' </summary>
    Private Sub daBaibai_RowUpdated(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbRowUpdatedEventArgs) Handles daBaibai.RowUpdated
        ' Only a successful INSERT is handled; updates and deletes keep their IDs. SELECT
        ' @@IDENTITY runs on the INSERT's own connection, which returns the value just generated
        ' there. The adapter then accepts the row, which makes that ID the Original value used in
        ' the WHERE of later commands.
        If e.Status = UpdateStatus.Continue AndAlso e.StatementType = StatementType.Insert Then
            e.Row("ID") = New System.Data.OleDb.OleDbCommand("SELECT @@IDENTITY", e.Command.Connection).ExecuteScalar()
        End If
    End Sub

    ''' <summary>
    ''' Builds daBiaMei the same way for 売買銘柄情報 and fills it without binding a view; the table only
    ''' feeds lstMei and the 銘柄 lookups. Marker counts are 5 for the DELETE (the code, then name and
    ''' kana twice each), 3 for the INSERT, and 7 for the UPDATE (2 SET values, then the 5 WHERE
    ''' values).
    ''' </summary>
    Private Sub CreateDataSetBaiMei()

        Dim strSQL As String
        Dim tblColumnId As System.Data.DataColumn

        Try

            conn = clsAccessData.getSqlConn()
            'アダプタオブジェクトの生成
            daBaiMei = New System.Data.OleDb.OleDbDataAdapter


            ' 売買銘柄情報テーブルのコマンドオブジェクトの作成

            ' SELECTコマンドオブジェクト生成
            strSQL = "SELECT 売買銘柄情報.* "
            strSQL = strSQL & "FROM 売買銘柄情報;"
            selectcmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            selectcmd.CommandTimeout = 15
            daBaiMei.SelectCommand = selectcmd

            ' *** DELETEコマンドオブジェクト生成 ***
            strSQL = "DELETE FROM 売買銘柄情報 "
            ' 銘柄コード is compared directly, with no null alternative, because it is the key.
            strSQL = strSQL & "WHERE (銘柄コード =?) AND (銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND "
            strSQL = strSQL & "(銘柄名カナ =? OR ? IS NULL AND 銘柄名カナ IS NULL);"
            deletecmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            deletecmd.CommandTimeout = 15
            daBaiMei.DeleteCommand = deletecmd

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名カナ"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.DeleteCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名カナ1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.DeleteCommand.Parameters.Add(prm)

            ' INSERTコマンドオブジェクト生成
            strSQL = "INSERT INTO 売買銘柄情報 "
            strSQL = strSQL & "(銘柄コード, 銘柄名, [銘柄名カナ]) "
            strSQL = strSQL & "VALUES(?,?,?);"
            ' The INSERT supplies 銘柄コード itself, taken from the row the form built, so nothing
            ' needs to be read back after it.
            insertcmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            insertcmd.CommandTimeout = 15
            daBaiMei.InsertCommand = insertcmd

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaiMei.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaiMei.InsertCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名カナ"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaiMei.InsertCommand.Parameters.Add(prm)

            ' UPDATEコマンドオブジェクト生成
            strSQL = "UPDATE 売買銘柄情報 "
            strSQL = strSQL & "SET 銘柄名 =?, 銘柄名カナ =? "
            strSQL = strSQL & "WHERE (銘柄コード =?) AND (銘柄名 =? OR ? IS NULL AND 銘柄名 IS NULL) AND "
            strSQL = strSQL & "(銘柄名カナ =? OR ? IS NULL AND 銘柄名カナ IS NULL);"
            updatecmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            '710 コマンドのタイムアウト時間を15秒に設定
            updatecmd.CommandTimeout = 15
            daBaiMei.UpdateCommand = updatecmd

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaiMei.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名カナ"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = System.Data.DataRowVersion.Current
            daBaiMei.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄コード"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄コード"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名カナ"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.UpdateCommand.Parameters.Add(prm)

            prm = New System.Data.OleDb.OleDbParameter()
            prm.ParameterName = "Original_銘柄名カナ1"
            prm.OleDbType = System.Data.OleDb.OleDbType.VarChar
            prm.SourceColumn = "銘柄名カナ"
            prm.SourceVersion = System.Data.DataRowVersion.Original
            daBaiMei.UpdateCommand.Parameters.Add(prm)

            ' dtTable is reused: from here on it refers to 売買銘柄情報, not 売買データ.
            dtTable = BaiSet.Tables.Add("売買銘柄情報")

            'スキーマ作成
            tblColumnId = dtTable.Columns.Add("銘柄コード", System.Type.GetType("System.String"))
            ' The primary key on 銘柄コード is what lets dbgKai_CurrentCellChanged call Rows.Find with
            ' a code. Only this column is declared before Fill, which adds the others from the
            ' SELECT.
            dtTable.PrimaryKey = New DataColumn() {tblColumnId}

            'DataSet 内部の DataTable オブジェクト
            daBaiMei.Fill(BaiSet, "売買銘柄情報")

        Catch exc As Exception

            MessageBox.Show(exc.Message)
            Throw New Exception(exc.ToString)

        Finally

            If Not conn Is Nothing Then
                conn.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs when the 買い grid's 約定日 edit box is about to lose focus. If both 約定日 and 銘柄コード are
    ''' present and 株数 and 単価 are non-zero, it recalculates the row; otherwise, if a single 銘柄 is
    ''' chosen in lstMei, it copies that entry's code and name into the row. It never sets e.Cancel,
    ''' so focus always moves on.
    ''' </summary>
    Private Sub tbKaiDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim CurCol As Integer   ' カレントのカラム番号
        Dim CurRow As Long      ' カレントの行番号
        Dim strSQL As String

        Try

            If dvKai.Count = 0 Then Exit Sub

            CurRow = dbgKai.CurrentCell.RowNumber
            CurCol = dbgKai.CurrentCell.ColumnNumber

            '銘柄コードと約定日が入っていればOKとする
            If Not IsDBNull(dbgKai.Item(CInt(CurRow), 0)) And Not IsDBNull(dbgKai.Item(CInt(CurRow), 1)) Then

                '該当株数、単価が入っていれば、約定金額と取得単価の算出を行います。
                If Not IsDBNull(dbgKai.Item(CInt(CurRow), 3)) And Not IsDBNull(dbgKai.Item(CInt(CurRow), 4)) Then
                    ' Both values must be non-zero, so 株数 100 with 単価 0 skips the calculation.
                    ' Comparison binds before Not, and Not before And, so each Not applies to its
                    ' own comparison.
                    If (Not dbgKai.Item(CInt(CurRow), 3) = 0) And Not dbgKai.Item(CInt(CurRow), 4) = 0 Then
                        Call 購入価額算出(CurRow)
                    End If
                End If
            Else
                ' 銘柄コンボボックスから選択しているときの処理
                If Not IsNothing(Me.lstMei.SelectedItem) Then
                    If Me.lstMei.SelectedIndex <> 0 Then
                        ' Mid(item, 1, 4) gives the code. For the name, the length passed is the
                        ' entry length minus 4, one more than the characters after the Tab, and
                        ' Mid returns only what is left. For example, an entry of 1234, Tab, ABC
                        ' (length 8) gives Mid(item, 6, 4) = ABC.
                        dbgKai.Item(CInt(CurRow), 1) = Mid(CStr(lstMei.SelectedItem), 1, 4)
                        strSQL = CStr(Me.lstMei.SelectedItem)
                        dbgKai.Item(CInt(CurRow), 2) = Mid(CStr(lstMei.SelectedItem), 6, strSQL.Length - 4)
                    End If
                End If
            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' When the 買い grid's 銘柄コード edit box loses focus, looks the code up in 銘柄マスタ. On a match it
    ''' writes the name and 区分 0 and, if 株数 and 単価 are both non-zero, recalculates through 購入価額算出.
    ''' An unknown code only raises a message: the code stays in the cell and focus moves on.
    ''' </summary>
    Private Sub tbKaiMeiCd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim CurCol As Integer   ' カレントのカラム番号
        Dim CurRow As Long      ' カレントの行番号
        Dim strSQL As String
        Dim dsSet As DataSet
        Dim rowSet As DataRow

        Try

            If dvKai.Count = 0 Then Exit Sub

            CurRow = dbgKai.CurrentCell.RowNumber
            CurCol = dbgKai.CurrentCell.ColumnNumber

            If Not IsDBNull(dbgKai.Item(CInt(CurRow), 1)) Then

                ' 該当する銘柄があるかどうか
                strSQL = "SELECT 銘柄マスタ.* "
                strSQL = strSQL & "FROM 銘柄マスタ "
                ' Single quotes in the typed code are doubled so it stays inside the SQL string
                ' literal.
                strSQL = strSQL + "WHERE 銘柄コード='" & Replace(CStr(dbgKai.Item(CInt(CurRow), 1)), "'", "''") & "';"
                dsSet = clsAccessData.selectBySQL(strSQL, "銘柄マスタ")

                'データが１件もない場合は存在しない
                If dsSet.Tables("銘柄マスタ").Rows.Count = 0 Then

                    MessageBox.Show("該当する銘柄コードはありません。", "売買データ入力（買い）")

                Else

                    ' Only the first matching row is used.
                    rowSet = dsSet.Tables("銘柄マスタ").Rows(0)

                    'DBGの銘柄名カラムに値をセット
                    dbgKai.Item(CInt(CurRow), 2) = rowSet("銘柄名")
                    ' 区分 0 keeps the row inside dvKai's 区分=0 filter once it is committed.
                    dbgKai.Item(CInt(CurRow), 8) = 0

                    ' 該当株数、単価が入っていれば、約定金額と取得単価の算出を行います。
                    If Not IsDBNull(dbgKai.Item(CInt(CurRow), 3)) And Not IsDBNull(dbgKai.Item(CInt(CurRow), 4)) Then
                        If (Not dbgKai.Item(CInt(CurRow), 3) = 0) And Not dbgKai.Item(CInt(CurRow), 4) = 0 Then
                            Call 購入価額算出(CurRow)
                        End If
                    End If

                End If

            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

            If Not dsSet Is Nothing Then dsSet.Dispose()
            If Not rowSet Is Nothing Then rowSet = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' The 売り counterpart of tbKaiDate_Validating: it recalculates through 約定受渡金額算出 when the row
    ''' has 約定日, 銘柄コード and non-zero 株数 and 単価, and otherwise fills the code and name from the
    ''' selected list entry.
    ''' </summary>
    Private Sub tbUriDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim CurCol As Integer   ' カレントのカラム番号
        Dim CurRow As Long      ' カレントの行番号
        Dim strSQL As String

        Try

            If dvUri.Count = 0 Then Exit Sub

            CurRow = dbgUri.CurrentCell.RowNumber
            CurCol = dbgUri.CurrentCell.ColumnNumber

            '銘柄コードと約定日が入っていればOKとする
            If Not IsDBNull(dbgUri.Item(CInt(CurRow), 0)) And Not IsDBNull(dbgUri.Item(CInt(CurRow), 1)) Then

                '株数、単価が入っていれば、約定受渡金額の算出を行います。
                If Not IsDBNull(dbgUri.Item(CInt(CurRow), 3)) And Not IsDBNull(dbgUri.Item(CInt(CurRow), 4)) Then
                    If (Not dbgUri.Item(CInt(CurRow), 3) = 0) And Not dbgUri.Item(CInt(CurRow), 4) = 0 Then
                        Call 約定受渡金額算出(CurRow)
                    End If
                End If
            Else
                ' 銘柄コンボボックスから選択しているときの処理
                If Not IsNothing(Me.lstMei.SelectedItem) Then
                    If Me.lstMei.SelectedIndex <> 0 Then
                        dbgUri.Item(CInt(CurRow), 1) = Mid(CStr(lstMei.SelectedItem), 1, 4)
                        strSQL = CStr(Me.lstMei.SelectedItem)
                        dbgUri.Item(CInt(CurRow), 2) = Mid(CStr(lstMei.SelectedItem), 6, strSQL.Length - 4)
                    End If
                End If
            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally


        End Try

    End Sub

    ''' <summary>
    ''' The 売り counterpart of tbKaiMeiCd_Validating, recalculating through 約定受渡金額算出 after a
    ''' successful lookup.
    ''' </summary>
    Private Sub tbUriMeiCd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim CurCol As Integer   ' カレントのカラム番号
        Dim CurRow As Long      ' カレントの行番号
        Dim strSQL As String
        Dim dsSet As DataSet
        Dim rowSet As DataRow

        Try

            If dvUri.Count = 0 Then Exit Sub

            CurRow = dbgUri.CurrentCell.RowNumber
            CurCol = dbgUri.CurrentCell.ColumnNumber

            If Not IsDBNull(dbgUri.Item(CInt(CurRow), 1)) Then

                ' 該当する銘柄があるかどうか
                strSQL = "SELECT 銘柄マスタ.* "
                strSQL = strSQL & "FROM 銘柄マスタ "
                strSQL = strSQL + "WHERE 銘柄コード='" & Replace(CStr(dbgUri.Item(CInt(CurRow), 1)), "'", "''") & "';"
                dsSet = clsAccessData.selectBySQL(strSQL, "銘柄マスタ")

                'データが１件もない場合は存在しない
                If dsSet.Tables("銘柄マスタ").Rows.Count = 0 Then

                    MessageBox.Show("該当する銘柄コードはありません。", "売買データ入力（売り）")

                Else

                    rowSet = dsSet.Tables("銘柄マスタ").Rows(0)

                    'DBGの銘柄名カラムに値をセット
                    dbgUri.Item(CInt(CurRow), 2) = rowSet("銘柄名")
                    ' Column 16 is 区分; the value 1 keeps the row in dvUri's 区分=1 view once it is
                    ' committed.
                    dbgUri.Item(CInt(CurRow), 16) = 1

                    '株数、単価が入っていれば、約定受渡金額の算出を行います。
                    If Not IsDBNull(dbgUri.Item(CInt(CurRow), 3)) And Not IsDBNull(dbgUri.Item(CInt(CurRow), 4)) Then
                        If (Not dbgUri.Item(CInt(CurRow), 3) = 0) And Not dbgUri.Item(CInt(CurRow), 4) = 0 Then
                            Call 約定受渡金額算出(CurRow)
                        End If
                    End If

                End If

            End If

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

            If Not dsSet Is Nothing Then dsSet.Dispose()
            If Not rowSet Is Nothing Then rowSet = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Fills the computed columns of a 買い row. For example, 100 shares at 1,500 with a 500 fee give
    ''' 約定金額 150,000 in column 9 and 金額 150,500 in column 6, since the fee is added on a purchase.
    ''' When 金額 is non-zero, the row is committed through 行確定, and GetPriceComp and SonReComp then
    ''' work on BaiSet for the row's 銘柄コード and its ID from column 10.
    ''' </summary>
    Private Function 購入価額算出(ByRef iRow As Long)

        Dim decRieki As Decimal
        Dim decDaika As Decimal

        Try

            '金額①
            dbgKai.Item(CInt(iRow), 9) = dbgKai.Item(CInt(iRow), 3) * dbgKai.Item(CInt(iRow), 4)

            '金額②
            dbgKai.Item(CInt(iRow), 6) = (dbgKai.Item(CInt(iRow), 3) * dbgKai.Item(CInt(iRow), 4)) + dbgKai.Item(CInt(iRow), 5)

            ' *** 値幅　と　回収率計算を行う ***
            If dbgKai.Item(CInt(iRow), 6) <> 0 Then '0の時は処理しない

                ' A row started on the grid's new-row line joins the table only at EndEdit, so the
                ' commit must come before the routines that work on BaiSet. iRow is ByRef and then
                ' follows the row to its sorted place, carrying the caller's variable with it.
                If dvKai.Count <> 0 Then
                    iRow = 行確定(dbgKai, dvKai, iRow)
                End If

                '値幅、損益計算
                Call GetPriceComp(BaiSet, False, _
                                    CStr(dbgKai.Item(CInt(iRow), 1)), _
                                    CLng(dbgKai.Item(CInt(iRow), 10)), _
                                    decRieki, _
                                    decDaika)

                ' 損益再計算
                Call SonReComp(BaiSet, CStr(dbgKai.Item(CInt(iRow), 1)), bZeiComp)

            End If


        Catch exc As Exception

            MessageBox.Show(exc.Message)
            Throw New Exception(exc.ToString)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Commits the grid's current row and returns the place that the sorted view gives the row at iRow,
    ''' which moves when its 約定日 sorts before other rows.
    ''' </summary>
    Private Function 行確定(ByVal dbg As DataGrid, ByVal dv As DataView, ByVal iRow As Long) As Long

        ' drv is taken before the commit, so it still refers to the same row after EndEdit has
        ' re-sorted the view.
        Dim drv As DataRowView = dv(CInt(iRow))
        Dim iNew As Integer

        ' Commits the grid's current row, which is normally the row at iRow, so that Find sees the
        ' row at its sorted place.
        dv(dbg.CurrentCell.RowNumber).EndEdit()
        ' Find takes values in the view's sort order, 約定日 then ID, and ID makes the key unique.
        ' For example, with rows dated the 10th and the 20th and a new row at index 2 dated the
        ' 15th, the committed row sorts between them and Find returns 1.
        iNew = dv.Find(New Object() {drv("約定日"), drv("ID")})

        ' Mono's grid keeps its row number when the view moves the row and takes no new cell inside CurrentCellChanged, so it follows afterwards.
        If iRow = dbg.CurrentCell.RowNumber And iNew <> iRow Then
            ' Set before the posted move, so that CurrentCellChanged events raised in the meantime
            ' return before recording bk values or the old row number in cuuRow.
            bRowMoving = True
            ' BeginInvoke runs the lambda later, from the message loop, after the current event
            ' handling has returned. It clears the flag first, so the CurrentCellChanged raised by
            ' setting CurrentCell records the entered cell normally.
            dbg.BeginInvoke(New MethodInvoker(Sub()
                                                  bRowMoving = False
                                                  dbg.CurrentCell = New DataGridCell(iNew, dbg.CurrentCell.ColumnNumber)
                                              End Sub))
        End If

        Return iNew

    End Function

    ''' <summary>
    ''' Follows the same sequence as mnuMenuTriHistory_Click: commit each grid's current row if it
    ''' has a 約定日, save 売買データ, then show frmToriHistory for the selected list code.
    ''' </summary>
    Private Sub btnToriHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToriHistory.Click
        Dim frm As New frmToriHistory

        Try

            conn = clsAccessData.getSqlConn()

            If dvKai.Count <> 0 Then

                If Not IsDBNull(dbgKai.Item(dbgKai.CurrentCell.RowNumber, 0)) Then


                    dvKai(dbgKai.CurrentCell.RowNumber).EndEdit()

                End If
            End If

            '売りデータの最終行
            If Not dvUri.Count = 0 Then

                If Not IsDBNull(dbgUri.Item(dbgUri.CurrentCell.RowNumber, 0)) Then

                    dvUri(dbgUri.CurrentCell.RowNumber).EndEdit()

                End If
            End If

            daBaibai.Update(BaiSet, "売買データ")

            frm.plMeiCode = Mid(CStr(Me.lstMei.SelectedItem), 1, 4)

            frm.Show()

        Catch exc As Exception

            MessageBox.Show(exc.Message)

        Finally

            If Not conn Is Nothing Then
                conn.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Attached to the 株数 edit box of the 買い grid in Set_DataGridTableStyle.
    ''' </summary>
    Private Sub tbKaiSuu_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Sub

End Class
