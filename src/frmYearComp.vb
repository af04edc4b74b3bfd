''' <summary>
''' Builds a year-by-year summary of 売買データ in the dbgYearComp grid. カレンダ first gets one row per
''' January 1st across a year range, and FilterMake then groups trades by the year of 約定日 into
''' カレンダワーク and copies each group into the matching カレンダ row. Load sets the default range from the
''' earliest and latest 約定日 into 最小日 and 最大日, which btn集計 reuses when a range end is blank. The
''' table style must be registered under Q_年別損益集計 before FilterMake binds data under that name.
''' FilterMake also totals the bound rows into the summary text boxes and colors 損益 and 回収率 by sign.
''' </summary>
Public Class frmYearComp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set on load from the earliest and latest 約定日, and reused when a range end is left blank.
    ''' When no 約定日 is found, 最小日 stays at Date.MaxValue, so that a range starting at it is empty.
    ''' </summary>
    Dim 最小日 As Date = Date.MaxValue
    ''' <summary>
    ''' January 1st of the latest 約定日's year, set only when load finds a 約定日; otherwise it keeps the
    ''' Date default of 0001/01/01.
    ''' </summary>
    Dim 最大日 As Date

    ''' <summary>
    ''' Load runs in a fixed order: clear カレンダ, read 売買データ, set the range and text boxes, build the
    ''' calendar rows, register the grid style, then run FilterMake to aggregate and bind.
    ''' </summary>
    Private Sub frmYearComp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objDV As DataView = Nothing
        Dim objData1 As DataSet = Nothing
        Dim strSQL As String = Nothing

        Try

            'カレンダテーブル内容削除
            strSQL = "DELETE カレンダ.* FROM カレンダ;"
            ' カレンダテーブル生成_年 only appends rows, so without this delete, rows left from an earlier
            ' run would repeat their 日付 in the grid.
            Call executeBySQL(strSQL)

            '売買データテーブル抽出
            strSQL = "SELECT 売買データ.* FROM 売買データ;"
            objData1 = selectBySQL(strSQL, "売買データ")

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' With no trade rows the text boxes show the current year, but カレンダ stays empty, so
            ' the grid and totals show nothing.
            If objData1.Tables("売買データ").Rows.Count <> 0 Then
                '最大最小日付取得
                objDV = New DataView(objData1.Tables("売買データ"), "約定日 IS Not NUll", "約定日", DataViewRowState.CurrentRows)
                If objDV.Count <> 0 Then
                    ' The date is cut back to January 1st of its year, e.g. 2019/07/15 becomes
                    ' 2019/01/01. Any year before 1950, e.g. 1948, is raised to 1950/01/01.
                    If IsDBNull(objDV.Item(0).Item(2)) = False Then
                        最小日 = CDate(objDV.Item(0).Item(2))
                        最小日 = DateValue(CStr(DatePart(DateInterval.Year, 最小日)) & "/01/01")
                        If 最小日 < CDate("1950/1/1") Then
                            最小日 = CDate("1950/1/1")
                        End If
                    End If

                    ' The same filter sorted descending puts the latest 約定日 at index 0. No lower
                    ' or upper limit is applied to this end.
                    objDV = New DataView(objData1.Tables("売買データ"), "約定日 IS Not NUll", "約定日 DESC", DataViewRowState.CurrentRows)
                    If IsDBNull(objDV.Item(0).Item(2)) = False Then
                        最大日 = CDate(objDV.Item(0).Item(2))
                        最大日 = DateValue(CStr(DatePart(DateInterval.Year, 最大日)) & "/01/01")
                    End If

                    ' 最小日 is already a January 1st, so this shows e.g. "2019年"; the backslash
                    ' makes 年 a literal in the format string.
                    Me.txt期間自.Text = Format(DateValue(CStr(DatePart(DateInterval.Year, 最小日)) & "/01/01"), "yyyy\年")
                    Me.txt期間至.Text = Format(DateValue(CStr(DatePart(DateInterval.Year, 最大日)) & "/01/01"), "yyyy\年")
                    カレンダテーブル生成_年(最小日, 最大日)
                Else
                    ' Reached when rows exist but every 約定日 is null. Both boxes show the current
                    ' year and no calendar rows are built.
                    Me.txt期間自.Text = Format(DateValue(CStr(DatePart(DateInterval.Year, Now)) & "/01/01"), "yyyy\年")
                    Me.txt期間至.Text = Format(DateValue(CStr(DatePart(DateInterval.Year, Now)) & "/01/01"), "yyyy\年")
                End If
            Else
                Me.txt期間自.Text = Format(DateValue(CStr(DatePart(DateInterval.Year, Now)) & "/01/01"), "yyyy\年")
                Me.txt期間至.Text = Format(DateValue(CStr(DatePart(DateInterval.Year, Now)) & "/01/01"), "yyyy\年")
            End If

            'データグリッドのカラムスタイルの用意
            Set_DataGridTableStyle()

            ' Must come after Set_DataGridTableStyle so the binding under Q_年別損益集計 picks up the
            ' registered columns.
            Call FilterMake()

            Me.Cursor = System.Windows.Forms.Cursors.Default

        Catch Ex As Exception
            ' The message is shown, then rethrown as a new Exception whose message is the
            ' original's full ToString, stack trace included.
            MessageBox.Show(Ex.Message)
            Throw New Exception(Ex.ToString)
        Finally
            ' objDV holds only the descending view at this point; the ascending one was replaced
            ' without disposal.
            If objDV IsNot Nothing Then
                objDV.Dispose()
            End If
            If objData1 IsNot Nothing Then
                objData1.Dispose()
            End If
        End Try

    End Sub

    Private Sub frmYearComp_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    End Sub
    ''' <summary>
    ''' Runs three aggregate passes over 売買データ, each clearing カレンダワーク, inserting per-year groups and
    ''' updating カレンダ through an inner join on 日付. It then binds カレンダ to the grid and totals its
    ''' rows. Years outside カレンダ's range drop out of the join, so the join is what limits the result
    ''' to the chosen period.
    ''' </summary>
    Private Function FilterMake()
        ' Five progress steps: three aggregate passes, the binding, and the totals.
        Const cnsMaxProgresBar As Integer = 5
        Dim 損益計 As Decimal
        Dim 取得価額計 As Decimal
        Dim 勝ち As Long
        Dim 負け As Long
        Dim 分け As Long
        Dim strSQL As String = Nothing
        Dim i As Long
        Dim m As Long
        Dim n As Long
        Dim objData1 As DataSet

        Try
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = cnsMaxProgresBar
            ProgressBar1.Value = 0

            i = 0
            'カレンダワークテーブル内容削除
            strSQL = "DELETE カレンダワーク.* FROM カレンダワーク;"
            ' Each pass fills different columns of カレンダワーク. Leftover rows from a prior pass would
            ' duplicate 日付 keys and feed their empty columns into the next UPDATE.
            Call executeBySQL(strSQL)

            '	買付年毎の合計株数抽出クエリー作成
            strSQL = "INSERT INTO カレンダワーク ( 日付, 買数量 ) "
            ' The year key is text, e.g. 約定日 2020/03/05 gives "2020/" & "01/01" = "2020/01/01".
            ' This matches the January 1st dates that カレンダテーブル生成_年 stores.
            strSQL = strSQL & "SELECT Format([約定日],""yyyy/"") & ""01/01"" AS 買付年, Sum(売買データ.株数) AS 株数の合計 "
            strSQL = strSQL & "FROM 売買データ "
            ' Only rows with 区分 0 and a 約定日 are summed into 買数量.
            strSQL = strSQL & "WHERE(((売買データ.区分) = 0) And ((売買データ.約定日) Is Not Null)) "
            strSQL = strSQL & "GROUP BY Format([約定日],""yyyy/"") & ""01/01"";"
            Call executeBySQL(strSQL)

            'ワークからカレンダーテーブルへの更新
            strSQL = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            strSQL = strSQL & "SET カレンダ.買数量 = [カレンダワーク].[買数量];"
            Call executeBySQL(strSQL)

            i = i + 1
            ProgressBar1.Value = CInt(i)

            'カレンダワークテーブル内容削除
            strSQL = "DELETE カレンダワーク.* FROM カレンダワーク;"
            Call executeBySQL(strSQL)

            '売却年毎の損益合計抽出クエリー作成
            strSQL = "INSERT INTO カレンダワーク ( 日付, 売数量, 損益, 取得価額 ) "
            ' Rows with 区分 1 give per-year sums of 株数, 実損益 and 取得価額, which become 売数量, 損益 and
            ' 取得価額.
            strSQL = strSQL & "SELECT Format([約定日],""yyyy/"") & ""01/01"" AS 売却年, Sum(売買データ.株数) AS 株数の合計, Sum(売買データ.実損益) AS 実損益の合計, Sum(売買データ.取得価額) AS 取得価額の合計 "
            strSQL = strSQL & "FROM 売買データ "
            strSQL = strSQL & "WHERE(((売買データ.区分) = 1) And ((売買データ.約定日) Is Not Null)) "
            strSQL = strSQL & "GROUP BY Format([約定日],""yyyy/"") & ""01/01"";"
            Call executeBySQL(strSQL)

            'ワークからカレンダーテーブルへの更新
            strSQL = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            strSQL = strSQL & "SET カレンダ.売数量 = [カレンダワーク].[売数量], カレンダ.損益 = [カレンダワーク].[損益], カレンダ.取得価額 = [カレンダワーク].[取得価額];"
            Call executeBySQL(strSQL)

            i = i + 1
            ProgressBar1.Value = CInt(i)

            'カレンダワークテーブル内容削除
            strSQL = "DELETE カレンダワーク.* FROM カレンダワーク;"
            Call executeBySQL(strSQL)

            '売却年毎の勝敗件数抽出クエリー作成
            strSQL = "INSERT INTO カレンダワーク ( 日付, 勝ち, 負け, 分け ) "
            ' Count skips nulls, and IIf yields [ID] only when its test holds, so each Count
            ' tallies one sign of 譲渡損益. For example, 500, -200, 0 and 300 give 勝ち 2, 負け 1, 分け 1. A
            ' null 譲渡損益 counts in none of them. 損益 comes from 実損益, but the 勝敗 counts come from
            ' 譲渡損益.
            strSQL = strSQL & "SELECT Format([約定日],""yyyy/"") & ""01/01"" AS 年, Count(IIf([譲渡損益]>0,[ID])) AS 勝ち, Count(IIf([譲渡損益]<0,[ID])) AS 負け, Count(IIf([譲渡損益]=0,[ID])) AS 分け "
            strSQL = strSQL & "FROM 売買データ "
            strSQL = strSQL & "WHERE(((売買データ.区分) = 1) And ((売買データ.約定日) Is Not Null)) "
            strSQL = strSQL & "GROUP BY Format([約定日],""yyyy/"") & ""01/01"";"
            Call executeBySQL(strSQL)

            'ワークからカレンダーテーブルへの更新
            strSQL = "UPDATE カレンダ INNER JOIN カレンダワーク ON カレンダ.日付 = カレンダワーク.日付 "
            strSQL = strSQL & "SET カレンダ.勝ち = [カレンダワーク].[勝ち], カレンダ.負け = [カレンダワーク].[負け], カレンダ.分け = [カレンダワーク].[分け];"
            Call executeBySQL(strSQL)

            i = i + 1
            ProgressBar1.Value = CInt(i)

            ' 回収率 is 損益/取得価額, computed only when 取得価額 is nonzero. 勝敗 is built as text such as
            ' "3勝1敗0分" when 勝ち is not null.
            strSQL = "SELECT カレンダ.*, IIf([取得価額]<>0,[損益]/[取得価額]) AS 回収率, IIf(Not (IsNull([勝ち])),[勝ち] & ""勝"" & [負け] & ""敗"" & [分け] & ""分"") AS 勝敗 "
            strSQL = strSQL & "FROM カレンダ ORDER BY カレンダ.日付;"
            objData1 = selectBySQL(strSQL, "Q_年別損益集計")
            ' The data member name must equal the style's MappingName, or the grid falls back to
            ' default columns and the indexed reads below shift.
            dbgYearComp.SetDataBinding(objData1, "Q_年別損益集計")

            i = i + 1
            ProgressBar1.Value = CInt(i)

            ' Cells are read by column index in the order Set_DataGridTableStyle adds them: 3 損益,
            ' 4 取得価額, 5 勝ち, 6 負け, 7 分け. Reordering the styles changes what is summed. Null cells,
            ' such as years with no 区分 1 rows, add nothing.
            m = BindingContext.Item(objData1, "Q_年別損益集計").Count - 1
            For n = 0 To m
                '損益
                If IsDBNull(dbgYearComp.Item(CInt(n), 3)) = False Then
                    損益計 = CDec(損益計 + dbgYearComp.Item(CInt(n), 3))
                End If
                '取得価額
                If IsDBNull(dbgYearComp.Item(CInt(n), 4)) = False Then
                    取得価額計 = CDec(取得価額計 + dbgYearComp.Item(CInt(n), 4))
                End If
                '勝ち
                If IsDBNull(dbgYearComp.Item(CInt(n), 5)) = False Then
                    勝ち = CLng(勝ち + dbgYearComp.Item(CInt(n), 5))
                End If
                '負け
                If IsDBNull(dbgYearComp.Item(CInt(n), 6)) = False Then
                    負け = CLng(負け + dbgYearComp.Item(CInt(n), 6))
                End If
                '分け
                If IsDBNull(dbgYearComp.Item(CInt(n), 7)) = False Then
                    分け = CLng(分け + dbgYearComp.Item(CInt(n), 7))
                End If

            Next

            ' A total of 1234567 shows as "1,234,567". The three separate checks cover negative,
            ' zero and positive, so exactly one color is applied.
            txt損益計.Text = Format(損益計, "#,##0")
            '損益が負の場合、ForeColor を赤、0ならば黒	0より大きいならば青にする
            If 損益計 < 0 Then
                txt損益計.ForeColor = Color.Red
            End If
            If 損益計 = 0 Then
                txt損益計.ForeColor = Color.Black
            End If
            If 損益計 > 0 Then
                txt損益計.ForeColor = Color.Blue
            End If

            txt取得価額計.Text = Format(取得価額計, "#,##0")

            ' The overall rate is total 損益 over total 取得価額, not an average of yearly rates. For
            ' example, 50,000 / 1,000,000 shows "5.0%". A zero 取得価額 total shows "0" in black.
            If 取得価額計 <> 0 Then
                txt回収率計.Text = Format(損益計 / 取得価額計, "0.0%")
                '回収率が負の場合、ForeColor を赤、0ならば黒	0より大きいならば青にする
                If (損益計 / 取得価額計) < 0 Then
                    txt回収率計.ForeColor = Color.Red
                End If
                If (損益計 / 取得価額計) = 0 Then
                    txt回収率計.ForeColor = Color.Black
                End If
                If (損益計 / 取得価額計) > 0 Then
                    txt回収率計.ForeColor = Color.Blue
                End If
            Else
                txt回収率計.Text = CStr(0)
                txt回収率計.ForeColor = Color.Black
            End If

            ' Totals are joined in the same form as the per-row 勝敗, e.g. "12勝5敗1分".
            txt勝敗計.Text = CStr(勝ち) & "勝" & CStr(負け) & "敗" & CStr(分け) & "分"

            i = i + 1
            ProgressBar1.Value = CInt(i)
            ' The bar is shared with カレンダテーブル生成_年, which shows it again and hides it when done.
            ProgressBar1.Visible = False

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            Throw New Exception(Ex.ToString)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Builds one style for Q_年別損益集計, with ten columns in a fixed order that FilterMake's index
    ''' reads depend on. Each column variable is set to Nothing once the style collection holds it,
    ''' so the Finally block disposes only an object still pending when an exception stops the
    ''' build.
    ''' </summary>
    Private Sub Set_DataGridTableStyle()

        Dim wobjDataGridTableStyle1 As New DataGridTableStyle
        Dim wobjTextBoxColumn As DataGridTextBoxColumn = Nothing
        Dim wobjMyColorColumn As MyColorColumn = Nothing

        Try
            wobjDataGridTableStyle1.MappingName = "Q_年別損益集計"
            wobjDataGridTableStyle1.HeaderBackColor = Color.FromArgb(153, 204, 204)
            wobjDataGridTableStyle1.HeaderForeColor = Color.FromArgb(0, 0, 255)

            '1.日付
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "日付"
            wobjTextBoxColumn.HeaderText = "日付"
            ' The 日付 values are January 1st dates, so a cell shows e.g. "2019年".
            wobjTextBoxColumn.Format = "yyyy\年"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Center
            wobjTextBoxColumn.Width = 160
            wobjTextBoxColumn.NullText = ""
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            '2.買数量
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "買数量"
            wobjTextBoxColumn.HeaderText = "買数量"
            wobjTextBoxColumn.Format = "#,##0"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Right
            wobjTextBoxColumn.Width = 75
            ' Rows with no 区分 0 activity display 0 instead of a blank cell.
            wobjTextBoxColumn.NullText = CStr(0)
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            '3.売数量
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "売数量"
            wobjTextBoxColumn.HeaderText = "売数量"
            wobjTextBoxColumn.Format = "#,##0"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Right
            wobjTextBoxColumn.Width = 75
            wobjTextBoxColumn.NullText = CStr(0)
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            '4.損益
            wobjMyColorColumn = New MyColorColumn
            wobjMyColorColumn.MappingName = "損益"
            wobjMyColorColumn.HeaderText = "損益"
            wobjMyColorColumn.Format = "#,##0"
            wobjMyColorColumn.Alignment = HorizontalAlignment.Right
            wobjMyColorColumn.Width = 100
            wobjMyColorColumn.NullText = CStr(0)
            '色設定
            wobjMyColorColumn.ColBackColor = Color.FromArgb(202, 255, 202)

            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjMyColorColumn)
            wobjMyColorColumn = Nothing

            '5.取得価額
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "取得価額"
            wobjTextBoxColumn.HeaderText = "取得価額"
            wobjTextBoxColumn.Format = "#,##0"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Right
            wobjTextBoxColumn.Width = 100
            wobjTextBoxColumn.NullText = CStr(0)
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            '6.勝ち
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "勝ち"
            wobjTextBoxColumn.HeaderText = ""
            wobjTextBoxColumn.Format = "#,##0"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Right
            ' Width 0 with an empty header keeps 勝ち out of sight while FilterMake can still read
            ' it by index; 負け and 分け are set up the same way.
            wobjTextBoxColumn.Width = 0
            wobjTextBoxColumn.NullText = CStr(0)
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            '7.負け
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "負け"
            wobjTextBoxColumn.HeaderText = ""
            wobjTextBoxColumn.Format = "#,##0"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Right
            wobjTextBoxColumn.Width = 0
            wobjTextBoxColumn.NullText = CStr(0)
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            '8.分け
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "分け"
            wobjTextBoxColumn.HeaderText = ""
            wobjTextBoxColumn.Format = "#,##0"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Right
            wobjTextBoxColumn.Width = 0
            wobjTextBoxColumn.NullText = CStr(0)
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            '9.回収率
            '	%表示　小数点第一位まで表示 0.0%
            wobjMyColorColumn = New MyColorColumn
            wobjMyColorColumn.MappingName = "回収率"
            wobjMyColorColumn.HeaderText = "回収率"
            ' A ratio of 0.05 displays as "5.0%".
            wobjMyColorColumn.Format = "0.0%"
            wobjMyColorColumn.Alignment = HorizontalAlignment.Right
            wobjMyColorColumn.Width = 55
            wobjMyColorColumn.NullText = CStr(0)
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjMyColorColumn)
            wobjMyColorColumn = Nothing

            '10.勝敗
            wobjTextBoxColumn = New System.Windows.Forms.DataGridTextBoxColumn
            wobjTextBoxColumn.MappingName = "勝敗"
            wobjTextBoxColumn.HeaderText = "勝敗"
            wobjTextBoxColumn.Alignment = HorizontalAlignment.Center
            wobjTextBoxColumn.Width = 140
            wobjTextBoxColumn.NullText = ""
            wobjDataGridTableStyle1.GridColumnStyles.Add(wobjTextBoxColumn)
            wobjTextBoxColumn = Nothing

            ' The style is set to Nothing after being added, so the Finally block does not dispose
            ' a style the grid now uses.
            dbgYearComp.TableStyles.Add(wobjDataGridTableStyle1)
            wobjDataGridTableStyle1 = Nothing

            dbgYearComp.CaptionBackColor = Color.FromArgb(153, 204, 204)

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            Throw New Exception(Ex.ToString)
        Finally
            If wobjDataGridTableStyle1 IsNot Nothing Then
                wobjDataGridTableStyle1.Dispose()
            End If
            If wobjTextBoxColumn IsNot Nothing Then
                wobjTextBoxColumn.Dispose()
            End If
            If wobjMyColorColumn IsNot Nothing Then
                wobjMyColorColumn.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' A blank box passes. Text that IsDate rejects cancels validation and keeps focus in the box.
    ''' </summary>
    Private Sub txt期間自_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt期間自.Validating
        With txt期間自
            If .Text <> "" Then
                If IsDate(.Text) = False Then
                    MessageBox.Show("正しい日付を入力してください。", "年別損益集計")
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End With
    End Sub

    Private Sub txt期間至_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt期間至.Validating
        With txt期間至
            If .Text <> "" Then
                If IsDate(.Text) = False Then
                    MessageBox.Show("正しい日付を入力してください。", "年別損益集計")
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Four input cases: only 自 filled is rejected; both blank uses 最小日 to 最大日; both filled uses
    ''' their years; only 至 filled uses 最小日 to 至. For example, 最小日 2018/01/01 and 至 "2020年" build
    ''' rows for 2018, 2019 and 2020.
    ''' </summary>
    Private Sub btn集計_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn集計.Click
        Dim strSQL As String

        If txt期間自.Text <> Nothing And txt期間至.Text = Nothing Then
            MessageBox.Show("至日付を入力してください。", "年別損益集計")
            txt期間至.Focus()
            Exit Sub
        End If
        If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
            ' Full parsed dates are compared, so equal years pass and build a single row.
            If CDate(txt期間自.Text) > CDate(txt期間至.Text) Then
                MessageBox.Show("期間自より大きい日付を入力してください。", "年別損益集計")
                txt期間至.Focus()
                Exit Sub
            End If
        End If
        'カレンダテーブル内容削除
        strSQL = "DELETE カレンダ.* FROM カレンダ;"
        ' Cleared before rebuilding because カレンダテーブル生成_年 only adds rows.
        Call executeBySQL(strSQL)

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        If txt期間自.Text = Nothing And txt期間至.Text = Nothing Then
            カレンダテーブル生成_年(最小日, 最大日)
        Else
            Dim 期間自 As Date
            Dim 期間至 As Date
            If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
                期間自 = DateValue(CStr(DatePart(DateInterval.Year, CDate(txt期間自.Text))) & "/01/01")
                期間至 = DateValue(CStr(DatePart(DateInterval.Year, CDate(txt期間至.Text))) & "/01/01")

                カレンダテーブル生成_年(期間自, 期間至)
            End If
            If txt期間自.Text = Nothing And txt期間至.Text <> Nothing Then
                期間至 = DateValue(CStr(DatePart(DateInterval.Year, CDate(txt期間至.Text))) & "/01/01")
                カレンダテーブル生成_年(最小日, 期間至)
            End If
        End If
        Call FilterMake()
        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub chk現保有銘柄_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call FilterMake()
    End Sub
    Private Sub frmYearComp_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub
    ''' <summary>
    ''' Loads the current カレンダ rows, then appends one row per year from 期間自 while ≤ 期間至. Update
    ''' inserts only the added rows, through the parameterized INSERT whose ? is bound to 日付. For
    ''' example, 2019/01/01 to 2021/01/01 adds 3 rows; 期間自 after 期間至 adds none. Callers pass January
    ''' 1st dates and clear カレンダ first.
    ''' </summary>
    Private Function カレンダテーブル生成_年(ByVal 期間自 As Date, ByVal 期間至 As Date)
        Dim strSQL As String
        Dim objSQLConn As System.Data.OleDb.OleDbConnection = Nothing
        Dim objDataAdapter1 As System.Data.OleDb.OleDbDataAdapter = Nothing
        Dim objDataSet1 As DataSet = Nothing
        Dim objDataRow As DataRow = Nothing
        Dim objCmd4 As System.Data.OleDb.OleDbCommand = Nothing
        Dim objColumn As System.Data.OleDb.OleDbParameter = Nothing
        Dim objCmd3 As System.Data.OleDb.OleDbCommand = Nothing
        Dim 日付 As Date
        Dim i As Long

        Try
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ' Maximum counts months while Value advances once per year. From 2019 to 2021 that is
            ' 24 against values 0 to 2, so Value never passes Maximum. For a single year both are
            ' 0, and for an empty range (期間至 before 期間自) Maximum is 0.
            ProgressBar1.Maximum = Math.Max(0, CInt(DateDiff(DateInterval.Month, 期間自, 期間至)))
            ProgressBar1.Value = 0

            objSQLConn = getSqlConn()
            objDataAdapter1 = New System.Data.OleDb.OleDbDataAdapter

            strSQL = "SELECT カレンダ.* FROM カレンダ;"
            objCmd3 = New OleDb.OleDbCommand(strSQL, objSQLConn)
            objCmd3.CommandTimeout = 15
            objDataAdapter1.SelectCommand = objCmd3
            '''	Insert用　Command Object
            strSQL = "INSERT INTO カレンダ ( 日付 ) "
            strSQL = strSQL & "VALUES(?);"

            '''	書き込み用のCommandオブジェクトの作成
            objCmd4 = New OleDb.OleDbCommand(strSQL, objSQLConn)
            '''	CommandTimeoutプロパティに15を設定
            objCmd4.CommandTimeout = 15
            '''	OleDbDataAdapterクラスのInsertCommandプロパティに設定
            objDataAdapter1.InsertCommand = objCmd4

            ''''' Create a Parameter for  the Insert Command Object'''
            objColumn = New OleDb.OleDbParameter()
            objColumn.ParameterName = "日付"
            objColumn.OleDbType = OleDb.OleDbType.DBDate
            objColumn.SourceColumn = "日付"
            objColumn.SourceVersion = DataRowVersion.Current
            objDataAdapter1.InsertCommand.Parameters.Add(objColumn)
            ' Create a DataSet To hold the records.
            objDataSet1 = New DataSet
            'DataTableの名前追加
            objDataSet1.Tables.Add("カレンダ")
            ' Filled rows arrive unchanged, so Update does not insert them again; only the rows
            ' added below carry the Added state.
            objDataAdapter1.Fill(objDataSet1, "カレンダ")

            i = 0
            日付 = 期間自
            Do While 日付 <= 期間至
                objDataRow = objDataSet1.Tables("カレンダ").NewRow()
                objDataRow("日付") = 日付
                objDataSet1.Tables("カレンダ").Rows.Add(objDataRow)

                日付 = DateAdd(DateInterval.Year, 1, 日付)
                ' Value is set before i grows, so it runs 0 to years-1.
                ProgressBar1.Value = CInt(i)
                i = i + 1
            Loop

            ' Only inserts happen, so no update or delete command is set on the adapter.
            objDataAdapter1.Update(objDataSet1, "カレンダ")

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            Throw New Exception(Ex.ToString)
        Finally
            ' The connection from getSqlConn is closed here whether or not the inserts succeeded.
            If objSQLConn IsNot Nothing Then
                objSQLConn.Close()
            End If
            If objDataAdapter1 IsNot Nothing Then
                objDataAdapter1.Dispose()
            End If
            If objCmd3 IsNot Nothing Then
                objCmd3.Dispose()
            End If
            If objCmd4 IsNot Nothing Then
                objCmd4.Dispose()
            End If
            If objColumn IsNot Nothing Then
                objColumn = Nothing
            End If
            If objDataRow IsNot Nothing Then
                objDataRow = Nothing
            End If
            If objDataSet1 IsNot Nothing Then
                objDataSet1.Dispose()
            End If

            ' Hidden and reset to 0 so FilterMake, which runs next, starts the shared bar from an
            ' empty state.
            ProgressBar1.Visible = False
            ProgressBar1.Value = 0

        End Try

    End Function

    ''' <summary>
    ''' Any text IsDate accepts is rewritten as its year, e.g. "2019/6/3" becomes "2019年". Rejected
    ''' text is left unchanged for Validating to report.
    ''' </summary>
    Private Sub txt期間自_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間自.LostFocus
        With txt期間自
            If IsDate(.Text) = True Then
                .Text = Format(CDate(.Text), "yyyy\年")
            End If
        End With

    End Sub

    Private Sub txt期間至_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間至.LostFocus
        With txt期間至
            If IsDate(.Text) = True Then
                .Text = Format(CDate(.Text), "yyyy\年")
            End If
        End With
    End Sub

    Private Sub mnuMenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Parses the box with CDate, moves it back one year and reformats it, e.g. "2019年" becomes
    ''' "2018年". A blank box is left alone; the other three buttons work the same way.
    ''' </summary>
    Private Sub btn自減_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn自減.Click
        If txt期間自.Text <> Nothing Then
            txt期間自.Text = Format(DateAdd(DateInterval.Year, -1, CDate(txt期間自.Text)), "yyyy\年")
        End If
    End Sub

    Private Sub btn自増_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn自増.Click
        If txt期間自.Text <> Nothing Then
            txt期間自.Text = Format(DateAdd(DateInterval.Year, 1, CDate(txt期間自.Text)), "yyyy\年")
        End If
    End Sub

    Private Sub btn至減_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn至減.Click
        If txt期間至.Text <> Nothing Then
            txt期間至.Text = Format(DateAdd(DateInterval.Year, -1, CDate(txt期間至.Text)), "yyyy\年")
        End If
    End Sub

    Private Sub btn至増_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn至増.Click
        If txt期間至.Text <> Nothing Then
            txt期間至.Text = Format(DateAdd(DateInterval.Year, 1, CDate(txt期間至.Text)), "yyyy\年")
        End If
    End Sub

    ''' <summary>
    ''' Enter is sent as Tab to move focus to the next control, which runs the LostFocus and
    ''' Validating handlers. Returning True stops Enter from reaching the focused control; every
    ''' other key goes to the base handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Enter
                SendKeys.Send("{TAB}")
                Return True
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

End Class
