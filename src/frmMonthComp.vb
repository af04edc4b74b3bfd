' Builds a month-by-month profit summary of the trades in the Access table 売買データ and shows it in a
' grid with running totals. Load and btn集計_Click first clear カレンダ and refill it through
' カレンダテーブル生成_月 with one first-of-month row per month in the chosen range. FilterMake then fills
' those rows with buy and sell quantities, profit, cost and win/loss counts by way of the staging
' table カレンダワーク, binds the result to dbgMonthComp and totals it into the text boxes. カレンダ must be
' rebuilt before FilterMake runs, because FilterMake only updates rows that already exist. The
' grid style from Set_DataGridTableStyle must be in place too, because FilterMake reads cells by
' their column positions in that style.
Option Explicit On 

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data

Public Class frmMonthComp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by Load to the first day of the earliest and latest trade months. btn集計_Click falls back
    ''' on them when a bound is left blank. With no dated trades 最小日 stays at Date.MaxValue, so
    ''' that a period starting at it is empty.
    ''' </summary>
    Dim 最小日 As Date = Date.MaxValue
    Dim 最大日 As Date

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Clears カレンダ, reads every trade to find the first and last trade months, builds one カレンダ row
    ''' per month between them, then installs the grid style and fills the grid.
    ''' </summary>
    Private Sub frmMonthComp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ds売買データ As DataSet
        Dim DV As DataView
        Dim strSQL As String
        Dim 最小年, 最小月, 最大年, 最大月 As Integer
        Dim 最小, 最大 As Date
        Try
            'カレンダテーブル削除
            strSQL = "DELETE カレンダ.* FROM カレンダ;"
            clsAccessData.executeBySQL(strSQL)
            'Dataset 生成
            strSQL = "SELECT 売買データ.* FROM 売買データ;"
            ds売買データ = clsAccessData.selectBySQL(strSQL, "売買データ")
            Cursor = Cursors.WaitCursor
            ' With no dated trades, 最小日 and 最大日 keep their first values and no calendar rows are
            ' built here.
            If ds売買データ.Tables("売買データ").Rows.Count <> 0 Then
                '最小年月を求める
                DV = New DataView(ds売買データ.Tables("売買データ"), "約定日 IS Not NUll", "約定日", DataViewRowState.CurrentRows)
                ' Null dates are filtered out and the view is sorted ascending, so row 0 holds the
                ' earliest trade; column ordinal 2 is read as its date.
                If DV.Count <> 0 Then
                    '最小年月を求める
                    If IsDBNull(DV(0)(2)) = False Then
                        最小 = CType(DV(0)(2), Date)
                        最小年 = DatePart(DateInterval.Year, 最小)
                        最小月 = DatePart(DateInterval.Month, 最小)
                        最小日 = DateValue(最小年 & "/" & 最小月 & "/01")
                        ' Clamps the start so the calendar never begins before January 1950; a
                        ' trade dated 1948/5/3 still starts the range at 1950/1/1.
                        If 最小日 < CType("1950/1/1", Date) Then 最小日 = CType("1950/1/1", Date)
                    End If
                    ' Same filter, sorted descending, so row 0 is now the latest trade. Count
                    ' needs no second check because the rows are the same. For example, a trade on
                    ' 2023/11/20 gives 最大日 2023/11/01.
                    DV = New DataView(ds売買データ.Tables("売買データ"), "約定日 IS Not NUll", "約定日 DESC", DataViewRowState.CurrentRows)
                    '最大年月を求める
                    If IsDBNull(DV(0)(2)) = False Then
                        最大 = CType(DV(0)(2), Date)
                        最大年 = DatePart(DateInterval.Year, 最大)
                        最大月 = DatePart(DateInterval.Month, 最大)
                        最大日 = DateValue(最大年 & "/" & 最大月 & "/01")
                    End If
                    カレンダテーブル生成_月(最小日, 最大日)
                End If
            End If
            ' The style is mapped to "Q_月別損益集計", the table name FilterMake binds, so it has to be
            ' added before that binding.
            Set_DataGridTableStyle()
            FilterMake()
            Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' After the message box the error is raised again as a plain Exception carrying the
            ' full original text, so the caller sees only that type.
            Throw New Exception(ex.ToString)
        Finally
            If Not (DV Is Nothing) Then DV.Dispose()
            If Not (ds売買データ Is Nothing) Then ds売買データ.Dispose()
        End Try

    End Sub

    Private Sub frmMonthComp_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    End Sub

    ''' <summary>
    ''' Runs three staging passes: clear カレンダワーク, insert per-month sums for one kind of trade, then
    ''' copy them into カレンダ with an inner join. Months with no matching trades keep Null, which the
    ''' grid shows as 0. Trade months outside the カレンダ range are dropped by the join. The progress
    ''' bar moves one step per pass and per later stage, five in all.
    ''' </summary>
    Private Function FilterMake()
        Dim DS As DataSet
        Dim strSQL As String = Nothing
        Dim i, cnt売買数量 As Long
        Dim 実損益, 取得価額の合計 As Decimal
        Dim 勝ち, 負け, 分け As Long
        Try
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = 5
            ProgressBar1.Value = 0
            cnt売買数量 = 0
            '月毎の売買数量を集計・更新
            strSQL = "DELETE カレンダワーク.* FROM カレンダワーク;"
            clsAccessData.executeBySQL(strSQL)
            'カレンダワーク作成処理
            strSQL = "INSERT INTO カレンダワーク ( 日付, 買数量 ) "
            ' The month key is the trade date cut to its first day, so 2021/07/19 becomes
            ' 2021/07/01 and meets the matching カレンダ row in the join.
            strSQL &= "SELECT Format([約定日],""yyyy/mm/"") & ""01"" AS 買付月, Sum(売買データ.株数) AS 株数の合計 "
            strSQL &= "FROM 売買データ "
            ' Only 区分 = 0 rows are summed into 買数量.
            strSQL &= "WHERE(((売買データ.区分) = 0) And ((売買データ.約定日) Is Not Null)) "
            strSQL &= "GROUP BY Format([約定日],""yyyy/mm/"") & ""01"";"
            clsAccessData.executeBySQL(strSQL)
            'カレンダテーブルに登録処理
            strSQL = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            strSQL &= "SET カレンダ.買数量 = [カレンダワーク].[買数量];"
            clsAccessData.executeBySQL(strSQL)
            cnt売買数量 += 1
            ProgressBar1.Value = CType(cnt売買数量, Integer)

            '月毎の売却数量を集計・更新
            strSQL = "DELETE カレンダワーク.* FROM カレンダワーク;"
            clsAccessData.executeBySQL(strSQL)
            'カレンダワーク作成処理
            strSQL = "INSERT INTO カレンダワーク ( 日付, 売数量, 損益, 取得価額 ) "
            strSQL &= "SELECT Format([約定日],""yyyy/mm/"") & ""01"" AS 売却月, Sum(売買データ.株数) AS 株数の合計, Sum(売買データ.実損益) AS 実損益の合計, Sum(売買データ.取得価額) AS 取得価額の合計 "
            strSQL &= "FROM 売買データ "
            ' Only 区分 = 1 rows feed 売数量, 損益 and 取得価額.
            strSQL &= "WHERE(((売買データ.区分) = 1) And ((売買データ.約定日) Is Not Null)) "
            strSQL &= "GROUP BY Format([約定日],""yyyy/mm/"") & ""01"";"
            clsAccessData.executeBySQL(strSQL)
            'カレンダテーブルに登録処理
            strSQL = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            strSQL &= "SET カレンダ.売数量 = [カレンダワーク].[売数量], カレンダ.損益 = [カレンダワーク].[損益], カレンダ.取得価額 = [カレンダワーク].[取得価額];"
            clsAccessData.executeBySQL(strSQL)
            cnt売買数量 += 1
            ProgressBar1.Value = CType(cnt売買数量, Integer)

            '月毎の勝敗を集計・更新
            strSQL = "DELETE カレンダワーク.* FROM カレンダワーク;"
            clsAccessData.executeBySQL(strSQL)
            'カレンダワーク作成処理
            strSQL = "INSERT INTO カレンダワーク ( 日付, 勝ち, 負け, 分け ) "
            ' Each IIf gives Null when its test fails, and Count skips Nulls, so each column
            ' counts only rows of one sign of 譲渡損益. A row whose 譲渡損益 is Null lands in none of the
            ' three.
            strSQL &= "SELECT Format([約定日],""yyyy/mm/"") & ""01"" AS 月, Count(IIf([譲渡損益]>0,[ID])) AS 勝ち, Count(IIf([譲渡損益]<0,[ID])) AS 負け, Count(IIf([譲渡損益]=0,[ID])) AS 分け "
            strSQL &= "FROM 売買データ "
            strSQL &= "WHERE(((売買データ.区分) = 1) And ((売買データ.約定日) Is Not Null)) "
            strSQL &= "GROUP BY Format([約定日],""yyyy/mm/"") & ""01"";"
            clsAccessData.executeBySQL(strSQL)

            'カレンダワーク更新処理
            strSQL = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            strSQL &= "SET カレンダ.勝ち = [カレンダワーク].[勝ち], カレンダ.負け = [カレンダワーク].[負け], カレンダ.分け = [カレンダワーク].[分け];"
            clsAccessData.executeBySQL(strSQL)
            cnt売買数量 += 1
            ProgressBar1.Value = CType(cnt売買数量, Integer)

            ' 回収率 is 損益 divided by 取得価額, for example 50,000 / 1,000,000 = 0.05, shown as 5.0%; it
            ' is Null when 取得価額 is 0. 勝敗 reads like 3勝1敗0分 and is Null for months with no sells.
            strSQL = "SELECT カレンダ.*, IIf([取得価額]<>0,[損益]/[取得価額]) AS 回収率, IIf(Not (IsNull([勝ち])),[勝ち] & ""勝"" & [負け] & ""敗"" & [分け] & ""分"") AS 勝敗 "
            strSQL &= "FROM カレンダ "
            strSQL &= "ORDER BY カレンダ.日付;"

            DS = clsAccessData.selectBySQL(strSQL, "Q_月別損益集計")
            dbgMonthComp.SetDataBinding(DS, "Q_月別損益集計")
            cnt売買数量 += 1
            ProgressBar1.Value = CType(cnt売買数量, Integer)
            Dim cnt As Long
            ' Totals run over the rows as bound, which cover the whole カレンダ range.
            cnt = Me.BindingContext(DS, "Q_月別損益集計").Count - 1
            For i = 0 To cnt
                ' Column indexes are positions in the table style: 0 日付, 1 買数量, 2 売数量, 3 損益, 4
                ' 取得価額, 5 勝ち, 6 負け, 7 分け. Reordering the style columns changes what gets summed
                ' here.
                If IsDBNull(dbgMonthComp.Item(CType(i, Integer), 3)) = False Then
                    実損益 = CType(実損益 + dbgMonthComp.Item(CType(i, Integer), 3), Decimal)
                End If
                If IsDBNull(dbgMonthComp.Item(CType(i, Integer), 4)) = False Then
                    取得価額の合計 = CType(取得価額の合計 + dbgMonthComp.Item(CType(i, Integer), 4), Decimal)
                End If
                If IsDBNull(dbgMonthComp.Item(CType(i, Integer), 5)) = False Then
                    勝ち = CType(勝ち + dbgMonthComp.Item(CType(i, Integer), 5), Long)
                End If
                If IsDBNull(dbgMonthComp.Item(CType(i, Integer), 6)) = False Then
                    負け = CType(負け + dbgMonthComp.Item(CType(i, Integer), 6), Long)
                End If
                If IsDBNull(dbgMonthComp.Item(CType(i, Integer), 7)) = False Then
                    分け = CType(分け + dbgMonthComp.Item(CType(i, Integer), 7), Long)
                End If
            Next
            txt損益計.Text = Format(実損益, "#,##0")
            ' The total's colour follows its sign: red for a loss, black for zero, blue for a
            ' gain.
            If 実損益 < 0 Then
                txt損益計.ForeColor = Color.Red
            End If
            If 実損益 = 0 Then
                txt損益計.ForeColor = Color.Black
            End If
            If 実損益 > 0 Then
                txt損益計.ForeColor = Color.Blue
            End If

            txt取得価額計.Text = Format(取得価額の合計, "#,##0")
            ' The ratio is taken only for a nonzero cost. For example, -30,000 / 600,000 shows as
            ' -5.0% in red.
            If 取得価額の合計 <> 0 Then
                txt回収率計.Text = Format(実損益 / 取得価額の合計, "0.0%")
                If 実損益 / 取得価額の合計 < 0 Then
                    txt回収率計.ForeColor = Color.Red
                End If
                If 実損益 / 取得価額の合計 = 0 Then
                    txt回収率計.ForeColor = Color.Black
                End If
                If 実損益 / 取得価額の合計 > 0 Then
                    txt回収率計.ForeColor = Color.Blue
                End If
            Else
                ' With no cost there is no ratio, so a plain 0 is shown in black.
                txt回収率計.Text = CType(0, String)
                txt回収率計.ForeColor = Color.Black
            End If

            ' Builds the summed counts into the same form as the grid's 勝敗 column, for example
            ' 12勝5敗1分.
            txt勝敗計.Text = CType(勝ち, String) & "勝" & CType(負け, String) & "敗" & CType(分け, String) & "分"
            cnt売買数量 += 1
            ProgressBar1.Value = CType(cnt売買数量, Integer)
            ProgressBar1.Visible = False
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            If Not (DS Is Nothing) Then DS.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Defines the grid columns for "Q_月別損益集計". Their order sets the ordinals that FilterMake
    ''' reads, and the three zero-width columns keep the raw counts there without showing them.
    ''' </summary>
    Private Sub Set_DataGridTableStyle()
        '売買データ用
        Dim txt1 As DataGridTextBoxColumn
        Dim clr4, clr5 As MyColorColumn
        Dim tblStyle As New DataGridTableStyle
        Try
            tblStyle.MappingName = "Q_月別損益集計"
            tblStyle.HeaderBackColor = Color.FromArgb(153, 204, 204)
            tblStyle.HeaderForeColor = Color.FromArgb(0, 0, 255)
            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "日付"
            txt1.HeaderText = "日付"
            ' Months are shown as year and month only, for example 2021年07月, since every row is
            ' the first of its month.
            txt1.Format = "yyyy\年MM\月"
            txt1.Alignment = HorizontalAlignment.Center
            txt1.Width = 160
            txt1.NullText = ""
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing

            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "買数量"
            txt1.HeaderText = "買数量"
            txt1.Format = "#,##0"
            txt1.Alignment = HorizontalAlignment.Right
            txt1.Width = 75
            ' NullText "0" makes months without trades show 0 instead of blank.
            txt1.NullText = CType(0, String)
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing

            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "売数量"
            txt1.HeaderText = "売数量"
            txt1.Format = "#,##0"
            txt1.Alignment = HorizontalAlignment.Right
            txt1.Width = 75
            txt1.NullText = CType(0, String)
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing

            ' Only the 損益 column gets a ColBackColor setting.
            clr4 = New MyColorColumn
            clr4.MappingName = "損益"
            clr4.HeaderText = "損益"
            clr4.Format = "#,##0"
            clr4.Alignment = HorizontalAlignment.Right
            clr4.Width = 100
            clr4.NullText = CType(0, String)
            clr4.ColBackColor = Color.FromArgb(202, 255, 202)
            tblStyle.GridColumnStyles.Add(clr4)
            clr4 = Nothing

            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "取得価額"
            txt1.HeaderText = "取得価額"
            txt1.Format = "#,##0"
            txt1.Alignment = HorizontalAlignment.Right
            txt1.Width = 100
            txt1.NullText = CType(0, String)
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing


            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "勝ち"
            txt1.HeaderText = ""
            txt1.Format = "#,##0"
            txt1.Alignment = HorizontalAlignment.Right
            ' Width 0 hides 勝ち, which stays in the style so FilterMake can still read it at
            ' ordinal 5.
            txt1.Width = 0
            txt1.NullText = CType(0, String)
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing

            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "負け"
            txt1.HeaderText = ""
            txt1.Format = "#,##0"
            txt1.Alignment = HorizontalAlignment.Right
            ' Hidden like 勝ち; read at ordinal 6.
            txt1.Width = 0
            txt1.NullText = CType(0, String)
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing

            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "分け"
            txt1.HeaderText = ""
            txt1.Format = "#,##0"
            txt1.Alignment = HorizontalAlignment.Right
            ' Hidden like 勝ち; read at ordinal 7.
            txt1.Width = 0
            txt1.NullText = CType(0, String)
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing

            clr5 = New MyColorColumn
            clr5.MappingName = "回収率"
            clr5.HeaderText = "回収率"
            clr5.Format = "0.0%"
            clr5.Alignment = HorizontalAlignment.Right
            clr5.Width = 55
            clr5.NullText = CType(0, String)
            tblStyle.GridColumnStyles.Add(clr5)
            clr5 = Nothing

            ' The visible text column that stands in for the three hidden counts.
            txt1 = New DataGridTextBoxColumn
            txt1.MappingName = "勝敗"
            txt1.HeaderText = "勝敗"
            txt1.Alignment = HorizontalAlignment.Center
            txt1.Width = 140
            txt1.NullText = ""
            tblStyle.GridColumnStyles.Add(txt1)
            txt1 = Nothing

            dbgMonthComp.TableStyles.Add(tblStyle)
            ' Each reference is cleared once the grid holds the object, so the Finally block
            ' disposes only an object left unattached by an exception.
            tblStyle = Nothing
            dbgMonthComp.CaptionBackColor = Color.FromArgb(153, 204, 204)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            If Not (tblStyle Is Nothing) Then tblStyle.Dispose()
            If Not (txt1 Is Nothing) Then txt1.Dispose()
            If Not (clr4 Is Nothing) Then clr4.Dispose()
            If Not (clr5 Is Nothing) Then clr5.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A blank field is allowed. Text that is not a date cancels the event, which keeps focus in
    ''' the box.
    ''' </summary>
    Private Sub txt期間自_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt期間自.Validating
        With txt期間自
            'Not日付の入力チェック
            If Not (.Text = "") Then
                'NotＸが日付ならば
                If IsDate(.Text) = False Then
                    'メッセージ表示
                    MessageBox.Show("正しい日付を入力してください。", "月別損益集計")
                    'イベントをキャンセル
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same rule as the start box: blank passes, text that is not a date keeps focus here.
    ''' </summary>
    Private Sub txt期間至_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt期間至.Validating
        With txt期間至
            'Not日付の入力チェック
            If Not (.Text = "") Then
                'NotＸが日付ならば
                If IsDate(.Text) = False Then
                    'メッセージ表示
                    MessageBox.Show("正しい日付を入力してください。", "月別損益集計")
                    'イベントをキャンセル
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Four cases: both bounds blank uses the full trade range from Load, and a start with no end
    ''' is refused. Both bounds given must be in order, and an end alone starts at 最小日. Every
    ''' accepted case rebuilds カレンダ and reruns FilterMake.
    ''' </summary>
    Private Sub btn集計_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn集計.Click
        Dim strSQL As String
        Dim 集計期間自 As Date
        Dim 集計期間至 As Date
        Dim 最小年, 最小月, 最大年, 最大月 As Integer

        '集計期間自が入力されているのに、集計期間至が入力されていない場合
        If txt期間自.Text <> Nothing And txt期間至.Text = Nothing Then
            'メッセージ表示
            MessageBox.Show("至日付を入力してください。", "月別損益集計")
            'フォーカス移動
            txt期間至.Focus()
            Exit Sub
        End If

        '集計期間自と集計期間至が入力されている場合
        If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
            '集計期間自が集計期間至より大きい場合
            If CType(txt期間自.Text, Date) > CType(txt期間至.Text, Date) Then
                'メッセージ表示
                MessageBox.Show("期間自より大きい日付を入力してください。", "月別損益集計")
                'フォーカス移動
                txt期間至.Focus()
                Exit Sub
            End If
        End If

        'カレンダテーブル削除
        strSQL = "DELETE カレンダ.* FROM カレンダ;"
        ' カレンダ is emptied before any branch runs, so only the rows built below are summed.
        clsAccessData.executeBySQL(strSQL)
        Cursor = Cursors.WaitCursor
        ' In VB string comparison Nothing equals "", so these tests are true for an empty box.
        If txt期間自.Text = Nothing And txt期間至.Text = Nothing Then
            カレンダテーブル生成_月(最小日, 最大日)
        Else
            ' Both bounds are cut to the first of their month. For example, 2021/3/15 to 2021/5/2
            ' gives 2021/3/1 to 2021/5/1, which is three rows.
            If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
                '最小年月を求める
                最小年 = DatePart(DateInterval.Year, CType(txt期間自.Text, Date))
                最小月 = DatePart(DateInterval.Month, CType(txt期間自.Text, Date))
                集計期間自 = DateValue(最小年 & "/" & 最小月 & "/01")
                '最大年月を求める
                最大年 = DatePart(DateInterval.Year, CType(txt期間至.Text, Date))
                最大月 = DatePart(DateInterval.Month, CType(txt期間至.Text, Date))
                集計期間至 = DateValue(最大年 & "/" & 最大月 & "/01")
                カレンダテーブル生成_月(集計期間自, 集計期間至)
            End If
            ' With no dated trades 最小日 is Date.MaxValue, so this range is empty and no rows are
            ' built.
            If txt期間自.Text = Nothing And txt期間至.Text <> Nothing Then
                '最大年月を求める
                最大年 = DatePart(DateInterval.Year, CType(txt期間至.Text, Date))
                最大月 = DatePart(DateInterval.Month, CType(txt期間至.Text, Date))
                集計期間至 = DateValue(最大年 & "/" & 最大月 & "/01")
                カレンダテーブル生成_月(最小日, 集計期間至)
            End If
        End If
        ' Fills the freshly built rows and rebinds the grid.
        FilterMake()
        Cursor = Cursors.Default
    End Sub

    Private Sub chk現保有銘柄_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Reruns the aggregation over whatever カレンダ rows currently exist.
        FilterMake()
    End Sub

    Private Sub frmMonthComp_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    End Sub

    ''' <summary>
    ''' Loads the current カレンダ rows, adds one row per month from 期間自 to 期間至 inclusive, and writes
    ''' only the new rows through the parameterized INSERT. Callers pass first-of-month dates. A
    ''' later day would drift when the month is added, for example Jan 31, then Feb 28, then Mar 28.
    ''' </summary>
    Private Function カレンダテーブル生成_月(ByVal 期間自 As Date, ByVal 期間至 As Date)
        Dim cn As OleDbConnection
        Dim da As OleDbDataAdapter
        Dim cm As OleDbCommand
        Dim cm2 As OleDbCommand
        Dim dr As DataRow
        Dim ds As DataSet
        Dim p2 As OleDbParameter
        Dim i As Long
        Dim 日付 As Date

        Try
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ' For a range from January to March, Maximum is 2. The loop adds 3 rows with i going 0
            ' to 2, so Value never passes Maximum. An empty range (期間至 before 期間自) gives 0.
            ProgressBar1.Maximum = Math.Max(0, CType(DateDiff(DateInterval.Month, 期間自, 期間至), Integer))
            ProgressBar1.Value = 0

            cn = clsAccessData.getSqlConn()
            da = New OleDbDataAdapter()
            'SELECT文


            Dim sql As String = "SELECT カレンダ.* FROM カレンダ;"
            cm = New OleDbCommand(sql, cn)
            cm.CommandTimeout = 15
            da.SelectCommand = cm

            '挿入
            sql = "INSERT INTO カレンダ ( 日付 ) "
            sql &= "VALUES(?);"
            cm2 = New OleDbCommand(sql, cn)
            cm2.CommandTimeout = 15
            da.InsertCommand = cm2

            ' The single "?" placeholder is filled from the Current value of each new row's 日付.
            p2 = New OleDbParameter()
            p2.ParameterName = "日付"
            p2.OleDbType = OleDbType.DBDate
            p2.SourceColumn = "日付"
            p2.SourceVersion = DataRowVersion.Current
            da.InsertCommand.Parameters.Add(p2)

            ds = New DataSet()
            ds.Tables.Add("カレンダ")
            ' Filling first means pre-existing rows come back Unchanged, so Update writes only the
            ' rows added below.
            da.Fill(ds, "カレンダ")
            i = 0
            日付 = 期間自
            ' The loop includes the end month, so January to March adds three rows.
            While 期間至 >= 日付
                '####################
                'テーブルにレコードを追加
                dr = ds.Tables("カレンダ").NewRow
                dr("日付") = 日付
                ds.Tables("カレンダ").Rows.Add(dr)
                日付 = DateAdd(DateInterval.Month, 1, 日付)
                ' Value is set before i is incremented, so it ends at one less than the number of
                ' rows, which equals Maximum.
                ProgressBar1.Value = CType(i, Integer)
                i = i + 1
            End While
            ' Added rows go to the database through InsertCommand.
            da.Update(ds, "カレンダ")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            If Not (cn Is Nothing) Then cn.Close()
            If Not (da Is Nothing) Then da.Dispose()
            If Not (cm Is Nothing) Then cm.Dispose()
            If Not (cm2 Is Nothing) Then cm2.Dispose()
            If Not (p2 Is Nothing) Then p2 = Nothing
            If Not (dr Is Nothing) Then dr = Nothing
            If Not (ds Is Nothing) Then ds.Dispose()
            ' The bar is hidden and reset whether or not the build succeeded, so FilterMake starts
            ' from a clean bar.
            ProgressBar1.Visible = False
            ProgressBar1.Value = 0
        End Try
    End Function

    ''' <summary>
    ''' A valid date is rewritten as, for example, 2021年07月, dropping the day; btn集計 parses this
    ''' text again later.
    ''' </summary>
    Private Sub txt期間自_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間自.LostFocus
        With txt期間自
            '日付の入力チェック
            If IsDate(.Text) Then
                .Text = Format(CType(.Text, Date), "yyyy\年MM\月")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same rewrite as the start box, for example 2022年03月.
    ''' </summary>
    Private Sub txt期間至_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間至.LostFocus
        With txt期間至
            '日付の入力チェック
            If IsDate(.Text) Then
                .Text = Format(CType(.Text, Date), "yyyy\年MM\月")
            End If
        End With
    End Sub

    Private Sub mnuMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' EnterKeyTab
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Enter is turned into a Tab so focus moves to the next control; returning True keeps the
        ' Enter from reaching the control.
        Select Case keyData
            Case Keys.Enter
                System.Windows.Forms.SendKeys.Send("{TAB}")
                Return True    'イベントを処理したことにする
        End Select

        'イベントを処理しなかったことにする。
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
