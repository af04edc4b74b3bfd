' Builds a day-by-day profit and loss table from the trade table 売買データ. The カレンダ table is rebuilt
' with one row per calendar day of a period. FilterMake then fills each day with buy and sell
' quantities, profit, acquisition cost and win/loss counts, working through the scratch table
' カレンダワーク, binds the result to the grid and writes totals into the text boxes. On load the period
' runs over whole months, from the earliest to the latest trade. The button rebuilds the table for
' a period the user enters. カレンダ must be emptied and regenerated before FilterMake runs, and the
' grid style must exist before FilterMake reads grid cells by column index.
Imports System.Data
Imports System.Data.OleDb
Imports ADODB					'ActiveXDBの参照設定が必要

Public Class frmDayComp

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Set at load to the first day of the earliest trade month and the last day of the latest
    ''' trade month. The button reuses them when a period bound is left blank. With no dated
    ''' trades 最小日 stays at Date.MaxValue, so that a period starting at it is empty.
    ''' </summary>
    Dim 最小日 As Date = Date.MaxValue
    ''' <summary>
    ''' Left at its default Date.MinValue when there are no dated trades. Paired with 最小日 at
    ''' Date.MaxValue, a rebuild over that range adds no rows.
    ''' </summary>
    Dim 最大日 As Date

    Private Sub frmDayComp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ds As DataSet
        Dim dv As DataView
        Dim sqlstr As String

        Try
            'カレンダテーブルを削除
            sqlstr = "DELETE カレンダ.* FROM カレンダ;"
            ' カレンダテーブル生成_日 only adds rows, so the table is emptied first; leftover rows would
            ' otherwise repeat days.
            clsAccessData.executeBySQL(sqlstr)

            sqlstr = "SELECT 売買データ.* FROM 売買データ;"
            ds = clsAccessData.selectBySQL(sqlstr, "売買データ")

            'Show Wait Cursol
            Me.Cursor = Cursors.WaitCursor

            If ds.Tables("売買データ").Rows.Count <> 0 Then
                ' The filter drops rows without a trade date and the sort is ascending, so row 0
                ' holds the earliest trade; column index 2 of that row is read as its date.
                dv = New DataView(ds.Tables("売買データ"), "約定日 IS Not NUll", "約定日", DataViewRowState.CurrentRows)
                If Not dv.Count = 0 Then
                    Dim 一時日付 As Date
                    ' The earliest date is moved back to the 1st of its month, so a first trade on
                    ' the 17th starts the calendar on the 1st of that month.
                    If Not IsDBNull(dv.Item(0).Item(2)) Then
                        一時日付 = CType(dv.Item(0).Item(2), Date)
                        最小日 = DateValue(DatePart(DateInterval.Year, 一時日付) & "/" & DatePart(DateInterval.Month, 一時日付) & "/01")
                        ' Earlier dates are raised to this floor, which limits how many calendar
                        ' rows a stray old date can produce.
                        If 最小日 < CType("1950/1/1", Date) Then 最小日 = CType("1950/1/1", Date)
                    End If

                    ' Same filter but sorted descending, so row 0 is now the latest trade; the
                    ' Count check above already ensures a row exists.
                    dv = New DataView(ds.Tables("売買データ"), "約定日 IS Not NUll", "約定日 DESC", DataViewRowState.CurrentRows)
                    ' Adding a month to the 1st and subtracting a day gives the month's last day:
                    ' a trade on the 10th of a 30-day month gives the 30th, and one in February of
                    ' a leap year gives the 29th.
                    If Not IsDBNull(dv.Item(0).Item(2)) Then
                        一時日付 = CType(dv.Item(0).Item(2), Date)
                        最大日 = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, DateValue(DatePart(DateInterval.Year, 一時日付) & "/" & DatePart(DateInterval.Month, 一時日付) & "/01")))
                    End If
                    カレンダテーブル生成_日(最小日, 最大日)
                End If
            End If
            ' The style must be attached before FilterMake binds the data and reads cells by
            ' column index, because the style fixes that column order.
            Set_DataGridTableStyle()
            FilterMake()

            'Show Default Cursol
            Me.Cursor = Cursors.Default
        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            ' After the message is shown, the full exception text is raised again as a new
            ' Exception, so the failure still reaches the caller.
            Throw (New Exception(oExcept.ToString))
        Finally
            ' Both objects are disposed whichever path the Try took.
            If Not dv Is Nothing Then dv.Dispose()
            If Not ds Is Nothing Then ds.Dispose()
        End Try

    End Sub
    Private Sub frmDayComp_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    End Sub
    ''' <summary>
    ''' Fills the already generated カレンダ rows in three aggregate-and-join stages. It then reads the
    ''' table back with two computed columns, binds it to the grid, and sums grid cells into the
    ''' total boxes.
    ''' </summary>
    Private Function FilterMake()
        Dim 取得価額計 As Decimal
        Dim 損益計 As Decimal
        Dim 勝ち As Long
        Dim 負け As Long
        Dim 分け As Long
        Dim i As Long
        Dim ds As DataSet

        Dim sqlstr As String
        Dim cnt As Long

        Try
            Me.ProgressBar1.Visible = True
            Me.ProgressBar1.Minimum = 0
            ' The bar counts five steps: three aggregation stages, the bind, and the totals.
            Me.ProgressBar1.Maximum = 5
            Me.ProgressBar1.Value = 0
            cnt = 0

            'カレンダワークテーブルを削除
            sqlstr = "DELETE カレンダワーク.* FROM カレンダワーク;"
            ' Each stage writes a different set of columns into カレンダワーク, and the following UPDATE
            ' joins every row present. The scratch table is therefore emptied before each stage so
            ' that rows from the previous stage are not joined again.
            clsAccessData.executeBySQL(sqlstr)

            sqlstr = "INSERT INTO カレンダワーク ( 日付, 買数量 ) "
            sqlstr += "SELECT 売買データ.約定日, Sum(売買データ.株数) AS 株数の合計 "
            sqlstr += "FROM 売買データ "
            ' 区分 0 rows are summed per trade date into the buy quantity; HAVING drops the group
            ' with a null date.
            sqlstr += "WHERE(((売買データ.区分) = 0)) "
            sqlstr += "GROUP BY 売買データ.約定日 "
            sqlstr += "HAVING (((売買データ.約定日) Is Not Null));"
            clsAccessData.executeBySQL(sqlstr)

            ' The inner join fills only days that exist in カレンダ, so trades outside the period are
            ' ignored. Days with no trades keep Null, which the grid shows as its NullText 0.
            sqlstr = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            sqlstr += "SET カレンダ.買数量 = [カレンダワーク].[買数量];"
            clsAccessData.executeBySQL(sqlstr)


            cnt += 1
            Me.ProgressBar1.Value = cnt

            'カレンダワークテーブルを削除
            sqlstr = "DELETE カレンダワーク.* FROM カレンダワーク;"
            clsAccessData.executeBySQL(sqlstr)

            sqlstr = "INSERT INTO カレンダワーク ( 日付, 売数量, 損益, 取得価額 ) "
            sqlstr += "SELECT 売買データ.約定日, Sum(売買データ.株数) AS 株数の合計, Sum(売買データ.実損益) AS 実損益の合計, Sum(売買データ.取得価額) AS 取得価額の合計 "
            sqlstr += "FROM 売買データ "
            ' 区分 1 rows supply, per date, the sell quantity and the sums of 実損益 and 取得価額.
            sqlstr += "WHERE(((売買データ.区分) = 1)) "
            sqlstr += "GROUP BY 売買データ.約定日 "
            sqlstr += "HAVING (((売買データ.約定日) Is Not Null));"
            clsAccessData.executeBySQL(sqlstr)

            sqlstr = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            sqlstr += "SET カレンダ.売数量 = [カレンダワーク].[売数量], カレンダ.損益 = [カレンダワーク].[損益], カレンダ.取得価額 = [カレンダワーク].[取得価額];"
            clsAccessData.executeBySQL(sqlstr)

            cnt += 1
            Me.ProgressBar1.Value = cnt

            'カレンダワークテーブルを削除
            sqlstr = "DELETE カレンダワーク.* FROM カレンダワーク;"
            clsAccessData.executeBySQL(sqlstr)

            sqlstr = "INSERT INTO カレンダワーク ( 日付, 勝ち, 負け, 分け ) "
            ' IIf gives Null when its test fails, and Count skips Nulls, so each column counts
            ' only matching rows. A day whose 譲渡損益 values are 500, -200, 0 and 300 gets 勝ち 2, 負け
            ' 1, 分け 1. A row with a null 譲渡損益 falls into none of the three.
            sqlstr += "SELECT 売買データ.約定日, Count(IIf([譲渡損益]>0,[ID])) AS 勝ち, Count(IIf([譲渡損益]<0,[ID])) AS 負け, Count(IIf([譲渡損益]=0,[ID])) AS 分け "
            sqlstr += "FROM 売買データ "
            sqlstr += "WHERE(((売買データ.区分) = 1) And ((売買データ.約定日) Is Not Null)) "
            sqlstr += "GROUP BY 売買データ.約定日;"
            clsAccessData.executeBySQL(sqlstr)

            sqlstr = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            sqlstr += "SET カレンダ.勝ち = [カレンダワーク].[勝ち], カレンダ.負け = [カレンダワーク].[負け], カレンダ.分け = [カレンダワーク].[分け];"
            clsAccessData.executeBySQL(sqlstr)

            cnt += 1
            Me.ProgressBar1.Value = cnt

            ' The ratio is computed only where 取得価額 is nonzero, so there is no division by zero.
            ' The 勝敗 text, such as "2勝1敗1分", appears only on days where 勝ち is set, which are the
            ' days with 区分 1 trades.
            sqlstr = "SELECT カレンダ.*, IIf([取得価額]<>0,[損益]/[取得価額]) AS 回収率, IIf(Not (IsNull([勝ち])),[勝ち] & ""勝"" & [負け] & ""敗"" & [分け] & ""分"") AS 勝敗 "
            sqlstr += "FROM カレンダ "
            sqlstr += "ORDER BY カレンダ.日付;"
            ' This table name must equal the style's MappingName, or the grid falls back to
            ' default columns and the index-based totals read the wrong cells.
            ds = clsAccessData.selectBySQL(sqlstr, "Q_日別損益集計")
            Me.dbgDayComp.SetDataBinding(ds, "Q_日別損益集計")

            cnt += 1
            Me.ProgressBar1.Value = cnt

            '合計の算出
            Dim 一覧数 As Long = Me.BindingContext(ds, "Q_日別損益集計").Count - 1
            ' The column indexes follow the order in which Set_DataGridTableStyle adds columns.
            ' Index 3 is 損益 (into 損益計), 4 is 取得価額 (into 取得価額計), and 5, 6 and 7 are 勝ち, 負け and
            ' 分け. Reordering the columns changes these totals. Null cells are skipped.
            For i = 0 To 一覧数
                ' On an empty list the upper bound is -1, so the loop does not run and every total
                ' stays zero.
                If Not IsDBNull(dbgDayComp.Item(i, 3)) Then 損益計 += dbgDayComp.Item(i, 3)
                If Not IsDBNull(dbgDayComp.Item(i, 4)) Then 取得価額計 += dbgDayComp.Item(i, 4)
                If Not IsDBNull(dbgDayComp.Item(i, 5)) Then 勝ち += dbgDayComp.Item(i, 5)
                If Not IsDBNull(dbgDayComp.Item(i, 6)) Then 負け += dbgDayComp.Item(i, 6)
                If Not IsDBNull(dbgDayComp.Item(i, 7)) Then 分け += dbgDayComp.Item(i, 7)
            Next

            ' Red marks a loss, black zero and blue a profit; the three tests cover every value,
            ' so a color left from an earlier run is always replaced.
            txt損益計.Text = Format(損益計, "#,##0")
            If 損益計 < 0 Then Me.txt損益計.ForeColor = System.Drawing.Color.Red
            If 損益計 = 0 Then Me.txt損益計.ForeColor = System.Drawing.Color.Black
            If 損益計 > 0 Then Me.txt損益計.ForeColor = System.Drawing.Color.Blue

            txt取得価額計.Text = Format(取得価額計, "#,##0")
            ' Format "0.0%" multiplies by 100, so 損益計 50,000 over 取得価額計 1,000,000 shows "5.0%". When
            ' 取得価額計 is zero the ratio is not computed and "0" is shown.
            If 取得価額計 <> 0 Then
                txt回収率計.Text = Format(損益計 / 取得価額計, "0.0%")
                If 損益計 / 取得価額計 < 0 Then Me.txt回収率計.ForeColor = System.Drawing.Color.Red
                If 損益計 / 取得価額計 = 0 Then Me.txt回収率計.ForeColor = System.Drawing.Color.Black
                If 損益計 / 取得価額計 > 0 Then Me.txt回収率計.ForeColor = System.Drawing.Color.Blue
            Else
                txt回収率計.Text = CStr(0)
                Me.txt回収率計.ForeColor = System.Drawing.Color.Black
            End If
            ' Integer counts are joined into one string, for example 5 wins, 3 losses and 1 draw
            ' give "5勝3敗1分".
            txt勝敗計.Text = 勝ち & "勝" & 負け & "敗" & 分け & "分"
            cnt += 1
            Me.ProgressBar1.Value = cnt

            Me.ProgressBar1.Visible = False
        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw (New Exception(oExcept.ToString))
        Finally
        End Try


    End Function
    ''' <summary>
    ''' Defines the grid columns for the "Q_日別損益集計" table. Their order, date, buy, sell, profit,
    ''' cost, the three hidden counts, ratio and 勝敗, sets the indexes that FilterMake uses for its
    ''' totals.
    ''' </summary>
    Private Sub Set_DataGridTableStyle()
        'DataGridTableStyleオブジェクト生成()
        Dim Grid_TableStyle As New DataGridTableStyle
        Dim textColumn1 As System.Windows.Forms.DataGridTextBoxColumn
        Dim mt_Columns As MyColorColumn

        Try
            'DataGrid結びつける対象名設定()
            Grid_TableStyle.MappingName = "Q_日別損益集計"

            ' ヘッダー色設定
            Grid_TableStyle.HeaderBackColor = System.Drawing.Color.FromArgb(CType(&H99, Byte), CType(&HCC, Byte), CType(&HCC, Byte))
            Grid_TableStyle.HeaderForeColor = System.Drawing.Color.FromArgb(CType(&H0, Byte), CType(&H0, Byte), CType(&HFF, Byte))

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "日付"
            textColumn1.HeaderText = "日付"
            ' Shows the year, month and day in Japanese form, followed by the abbreviated weekday
            ' in parentheses.
            textColumn1.Format = "yyyy\年MM\月dd日 (ddd)"
            textColumn1.Alignment = HorizontalAlignment.Center
            textColumn1.Width = 160
            textColumn1.NullText = ""
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            ' Once added, the column belongs to the style. Clearing the variable keeps the Finally
            ' block from disposing it, while a column that fails before Add is still disposed
            ' there.
            textColumn1 = Nothing

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "買数量"
            textColumn1.HeaderText = "買数量"
            textColumn1.Format = "#,##0"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 75
            ' Days without buys hold Null and are shown as 0 rather than blank.
            textColumn1.NullText = CStr(0)
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = Nothing

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "売数量"
            textColumn1.HeaderText = "売数量"
            textColumn1.Format = "#,##0"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 75
            textColumn1.NullText = CStr(0)
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = Nothing

            mt_Columns = New MyColorColumn
            mt_Columns.MappingName = "損益"
            mt_Columns.HeaderText = "損益"
            mt_Columns.Format = "#,##0"
            mt_Columns.Alignment = HorizontalAlignment.Right
            mt_Columns.Width = 100
            mt_Columns.NullText = CStr(0)
            mt_Columns.ColBackColor = System.Drawing.Color.FromArgb(CType(&HCA, Byte), CType(&HFF, Byte), CType(&HCA, Byte))
            Grid_TableStyle.GridColumnStyles.Add(mt_Columns)
            mt_Columns = Nothing

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "取得価額"
            textColumn1.HeaderText = "取得価額"
            textColumn1.Format = "#,##0"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 100
            textColumn1.NullText = CStr(0)
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = Nothing

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "勝ち"
            textColumn1.HeaderText = ""
            textColumn1.Format = "#,##0"
            textColumn1.Alignment = HorizontalAlignment.Right
            ' Width 0 hides the count columns, yet they stay in the style, so grid indexes 5 to 7
            ' still reach them for the win/loss totals.
            textColumn1.Width = 0
            textColumn1.NullText = CStr(0)
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = Nothing

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "負け"
            textColumn1.HeaderText = ""
            textColumn1.Format = "#,##0"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 0
            textColumn1.NullText = CStr(0)
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = Nothing

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "分け"
            textColumn1.HeaderText = ""
            textColumn1.Format = "#,##0"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 0
            textColumn1.NullText = CStr(0)
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = Nothing


            mt_Columns = New MyColorColumn
            mt_Columns.MappingName = "回収率"
            mt_Columns.HeaderText = "回収率"
            ' A ratio of 0.05 is shown as "5.0%"; days without a ratio show 0.
            mt_Columns.Format = "0.0%"
            mt_Columns.Alignment = HorizontalAlignment.Right
            mt_Columns.Width = 55
            mt_Columns.NullText = CStr(0)
            Grid_TableStyle.GridColumnStyles.Add(mt_Columns)
            mt_Columns = Nothing

            textColumn1 = New System.Windows.Forms.DataGridTextBoxColumn()
            textColumn1.MappingName = "勝敗"
            textColumn1.HeaderText = "勝敗"
            textColumn1.Alignment = HorizontalAlignment.Center
            textColumn1.Width = 140
            textColumn1.NullText = ""
            Grid_TableStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = Nothing

            'データテーブルでの表示スタイルにDataGridのテーブルスタイルを設定()
            Me.dbgDayComp.TableStyles.Add(Grid_TableStyle)
            ' The grid now holds the style, so the variable is cleared to keep Finally from
            ' disposing it.
            Grid_TableStyle = Nothing
            'データグリッドの上部タイトルの背景色()
            Me.dbgDayComp.CaptionBackColor = System.Drawing.Color.FromArgb(CType(&H99, Byte), CType(&HCC, Byte), CType(&HCC, Byte))
        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw (New Exception(oExcept.ToString))
        Finally
            If Not Grid_TableStyle Is Nothing Then Grid_TableStyle.Dispose()
            If Not textColumn1 Is Nothing Then textColumn1.Dispose()
            If Not mt_Columns Is Nothing Then mt_Columns.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' A blank box passes validation, because the button treats a blank bound as "use the trade
    ''' range". Text that is not a date cancels the move, so focus stays in the box.
    ''' </summary>
    Private Sub txt期間自_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt期間自.Validating
        With txt期間自
            If .Text <> "" Then
                If Not IsDate(.Text) Then
                    MessageBox.Show("正しい日付を入力してください。", "日別損益集計")
                    e.Cancel = True
                End If
            End If
        End With
    End Sub
    Private Sub txt期間至_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt期間至.Validating
        With txt期間至
            If .Text <> "" Then
                If Not IsDate(.Text) Then
                    MessageBox.Show("正しい日付を入力してください。", "日別損益集計")
                    e.Cancel = True
                End If
            End If
        End With
    End Sub
    Private Sub btn集計_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn集計.Click
        Dim sqlstr As String

        ' In Visual Basic, comparing a string with Nothing is the same as comparing with an empty
        ' string, so these tests check for blank boxes. A start with no end is rejected here, so
        ' that case never reaches the calendar build below.
        If txt期間自.Text <> Nothing And txt期間至.Text = Nothing Then
            MessageBox.Show("至日付を入力してください。", "日別損益集計")
            txt期間至.Focus()
            Exit Sub
        End If
        If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
            ' Equal dates pass, which gives a one-day period.
            If CDate(txt期間自.Text) > CDate(txt期間至.Text) Then
                MessageBox.Show("期間自より大きい日付を入力してください。", "日別損益集計")
                txt期間至.Focus()
                Exit Sub
            End If
        End If

        'カレンダテーブルを削除
        sqlstr = "DELETE カレンダ.* FROM カレンダ;"
        ' The calendar is emptied before any of the rebuild branches below, so only the newly
        ' chosen period remains.
        clsAccessData.executeBySQL(sqlstr)

        Me.Cursor = Cursors.WaitCursor

        ' The two blank bounds fall back to the range found at load. A blank start with a given
        ' end runs from 最小日, and an end before 最小日 gives no rows.
        If txt期間自.Text = Nothing And txt期間至.Text = Nothing Then
            カレンダテーブル生成_日(最小日, 最大日)
        Else
            If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
                カレンダテーブル生成_日(CType(txt期間自.Text, Date), CType(txt期間至.Text, Date))
            End If
            If txt期間自.Text = Nothing And txt期間至.Text <> Nothing Then
                カレンダテーブル生成_日(最小日, CType(txt期間至.Text, Date))
            End If
        End If
        ' The calendar now holds fresh rows with Null totals, so the aggregation is rerun over
        ' them.
        FilterMake()

        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Reruns the aggregation over the current calendar rows without rebuilding the period.
    ''' </summary>
    Private Sub chk現保有銘柄_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FilterMake()
    End Sub
    Private Sub frmDayComp_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub
    ''' <summary>
    ''' Inserts one calendar row per day, each with its own INSERT statement. The bar advances once
    ''' per day.
    ''' </summary>
    Private Function カレンダテーブル生成_日bk(ByVal 期間自 As Date, ByVal 期間至 As Date)
        Dim 一時期間日 As Date
        Dim sqlstr As String
        Dim cnt As Long

        Try
            Me.ProgressBar1.Visible = True
            Me.ProgressBar1.Minimum = 0
            Me.ProgressBar1.Maximum = CInt(DateDiff(DateInterval.Day, 期間自, 期間至))
            Me.ProgressBar1.Value = 0
            cnt = 0
            一時期間日 = 期間自

            Do While 一時期間日 <= 期間至
                sqlstr = "INSERT INTO カレンダ ( 日付 ) "
                ' The date is placed in the SQL as a #...# date literal built with CStr.
                sqlstr += "VALUES(#" & CStr(一時期間日) & "#);"
                clsAccessData.executeBySQL(sqlstr)

                一時期間日 = DateAdd(DateInterval.Day, 1, 一時期間日)
                Me.ProgressBar1.Value = CInt(cnt)
                cnt += 1
            Loop

        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw (New Exception(oExcept.ToString))
        Finally
            Me.ProgressBar1.Visible = False
            Me.ProgressBar1.Value = 0
        End Try

    End Function
    ''' <summary>
    ''' Adds one カレンダ row for each day from 期間自 to 期間至, both included. The rows are built in a
    ''' DataSet and sent in a single adapter Update, not as one SQL call per day.
    ''' </summary>
    Private Function カレンダテーブル生成_日(ByVal 期間自 As Date, ByVal 期間至 As Date)
        Dim cn As OleDbConnection
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim insCmd As OleDbCommand
        Dim selCmd As OleDbCommand
        Dim paramDate As OleDbParameter
        Dim 一時期間日 As Date
        Dim sqlstr As String
        Dim cnt As Long

        Try
            Me.ProgressBar1.Visible = True
            Me.ProgressBar1.Minimum = 0
            ' cnt runs from 0 to the day difference, and the value is set before cnt is
            ' incremented. A 31-day period therefore gives Maximum 30 and values 0 to 30; an empty
            ' period (期間至 before 期間自) gives 0.
            Me.ProgressBar1.Maximum = Math.Max(0, CInt(DateDiff(DateInterval.Day, 期間自, 期間至)))
            Me.ProgressBar1.Value = 0

            cn = clsAccessData.getSqlConn()
            da = New OleDbDataAdapter()

            sqlstr = "SELECT カレンダ.* FROM カレンダ;"
            selCmd = New OleDbCommand(sqlstr, cn)
            selCmd.CommandTimeout = 15
            da.SelectCommand = selCmd

            sqlstr = "INSERT INTO カレンダ ( 日付 ) "
            ' OleDb binds ? placeholders by position, so the parameter's place in the collection
            ' matters, not its name. SourceColumn takes each added row's 日付 value.
            sqlstr += "VALUES(?);"
            insCmd = New OleDbCommand(sqlstr, cn)
            insCmd.CommandTimeout = 15
            da.InsertCommand = insCmd

            paramDate = New OleDbParameter()
            paramDate.ParameterName = "日付"
            paramDate.OleDbType = OleDbType.DBDate
            paramDate.SourceColumn = "日付"
            paramDate.SourceVersion = DataRowVersion.Current
            da.InsertCommand.Parameters.Add(paramDate)

            'データセットを作成して、TableNameプロパティを設定します
            ds = New DataSet()
            ds.Tables.Add("カレンダ")
            ' Fill brings in the table's columns, so NewRow has a 日付 field. Callers empty カレンダ
            ' first, so normally no existing rows are loaded.
            da.Fill(ds, "カレンダ")

            cnt = 0
            一時期間日 = 期間自

            ' The loop includes both ends: a period from the 1st to the 31st adds 31 rows, and an
            ' end before the start adds none.
            Do While 一時期間日 <= 期間至
                dr = ds.Tables("カレンダ").NewRow()
                dr.Item("日付") = 一時期間日

                ' Rows added here are marked Added, which is the state the adapter's Update sends
                ' through InsertCommand.
                ds.Tables("カレンダ").Rows.Add(dr)

                一時期間日 = DateAdd(DateInterval.Day, 1, 一時期間日)
                Me.ProgressBar1.Value = CInt(cnt)
                cnt += 1
            Loop

            ' One INSERT runs for each added row; the rows loaded by Fill are unchanged and are
            ' not sent.
            da.Update(ds, "カレンダ")

        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw (New Exception(oExcept.ToString))
        Finally
            ' The connection is closed whether or not the insert succeeded, and the bar is hidden
            ' and reset.
            If Not cn Is Nothing Then cn.Close()
            If Not da Is Nothing Then da.Dispose()
            If Not selCmd Is Nothing Then selCmd.Dispose()
            If Not insCmd Is Nothing Then insCmd.Dispose()
            If Not paramDate Is Nothing Then paramDate = Nothing
            If Not dr Is Nothing Then dr = Nothing
            If Not ds Is Nothing Then ds.Dispose()
            Me.ProgressBar1.Visible = False
            Me.ProgressBar1.Value = 0

        End Try

    End Function
    Private Sub txt期間自_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間自.LostFocus

        With txt期間自
            ' Only text that parses as a date is rewritten, so invalid input is left unchanged for
            ' Validating to reject.
            If IsDate(.Text) Then .Text = Format(CType(.Text, Date), "yyyy\年MM\月dd\日")
        End With

    End Sub
    Private Sub txt期間至_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間至.LostFocus

        With txt期間至
            If IsDate(.Text) Then .Text = Format(CType(.Text, Date), "yyyy\年MM\月dd\日")
        End With

    End Sub
    Private Sub mnuMenuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        Me.Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            ' Enter is turned into a Tab so it moves focus to the next control. Returning True
            ' marks the key as handled, so it is not processed further. All other keys go through
            ' normal handling.
            Case Keys.Enter
                '入力フォーカスを切り替える
                SendKeys.Send("{TAB}")
                Return True

            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select

    End Function

End Class
