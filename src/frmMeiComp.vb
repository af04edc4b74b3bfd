' Builds a per-stock profit and loss summary from trade and dividend tables, shows it in a grid,
' and totals it in text boxes underneath. On load the grid's column layout is set up first, then
' FilterMake runs; the aggregate button and the holdings checkbox rerun FilterMake after checking
' the two date boxes. FilterMake drops and recreates two views filtered by those dates, then runs
' one grouped query joining them and Q_銘柄別株残数 to the trade rows. After binding the result, it
' reads grid cells by column position to fill the totals. Enter acts like Tab, and date boxes are
' checked and reformatted when they lose focus.
Imports System.ComponentModel

Public Class frmMeiComp
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The table style's MappingName equals the table name FilterMake binds, so the grid uses these
    ''' columns. Any error is shown to the user and then rethrown with its full text.
    ''' </summary>
    Private Sub frmMeiComp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call Set_DataGridTableStyle()
            Call FilterMake()
        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw New Exception(oExcept.ToString)
        Finally
        End Try
    End Sub

    Private Sub frmMeiComp_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    End Sub

    ''' <summary>
    ''' Recreates the views with the current date filter baked into their definitions, queries one
    ''' row per stock code, binds it to dbgMeiComp, then sums grid columns 3 to 6 into the footer
    ''' boxes.
    ''' </summary>
    Private Function FilterMake()

        Dim dtsMeiComp As DataSet
        Dim strSQL, strCreateView As String
        Dim lngCnt, lngDataCnt As Long
        Dim decRiekiTotal, decHaiToukinTotal, _
            decShutokuKingakuTotal, decHaitouRiekiTotal As Decimal

        Try

            ' The view is dropped and recreated on every run, because its WHERE clause holds the
            ' literal dates from the text boxes.
            Call clsAccessData.executeBySQL("DROP VIEW Q_銘柄別勝敗")
            strCreateView = "CREATE VIEW Q_銘柄別勝敗 AS"
            ' IIf with no false branch yields Null, and Count skips Nulls, so each Count only
            ' counts rows matching its sign. For example, 譲渡損益 values 500, -200, 0 and 300 give 勝ち
            ' 2, 負け 1, 引分 1.
            strCreateView = strCreateView & " SELECT 売買データ.銘柄コード, Count(IIf([譲渡損益]>0,[ID])) AS 勝ち, Count(IIf([譲渡損益]<0,[ID])) AS 負け, Count(IIf([譲渡損益]=0,[ID])) AS 引分"
            strCreateView = strCreateView & " FROM(売買データ)"
            ' Only rows with 区分 = 1 are counted; the main query treats these same rows as sales
            ' (売却日). The date fragment appended next closes the parenthesis opened here.
            strCreateView = strCreateView & " WHERE (((売買データ.区分) = 1) And "
            ' Three date cases are built: both boxes empty means any non-null date, both filled
            ' means an inclusive BETWEEN, and only the end date means up to and including it.
            ' Dates become Access #yyyy/MM/dd# literals after CDate parses the box text.
            If txt期間自.Text = Nothing And txt期間至.Text = Nothing Then
                strCreateView = strCreateView & "((売買データ.約定日) Is Not Null)) "
            End If
            If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
                strCreateView = strCreateView & "(売買データ.約定日 BETWEEN #" & Format(CDate(txt期間自.Text), "yyyy/MM/dd") & "# AND #" & Format(CDate(txt期間至.Text), "yyyy/MM/dd") & "#)) "
            End If
            If txt期間自.Text = Nothing And txt期間至.Text <> Nothing Then
                strCreateView = strCreateView & "(売買データ.約定日 <=#" & Format(CDate(txt期間至.Text), "yyyy/MM/dd") & "#)) "
            End If
            strCreateView = strCreateView & " GROUP BY 売買データ.銘柄コード;"
            Call clsAccessData.executeBySQL(strCreateView)

            Call clsAccessData.executeBySQL("DROP VIEW Q_銘柄別損益集計_配当金")
            ' Sums 実益 per stock code over dividend rows whose 配当日 passes the same date rules as
            ' the trade view.
            strCreateView = "CREATE VIEW Q_銘柄別損益集計_配当金 AS"
            strCreateView = strCreateView & " SELECT 配当金データ.銘柄コード, Sum(配当金データ.実益) AS 配当金の合計"
            strCreateView = strCreateView & " FROM 配当金データ"
            strCreateView = strCreateView & " WHERE "
            If txt期間自.Text = Nothing And txt期間至.Text = Nothing Then
                strCreateView = strCreateView & "(((配当金データ.配当日) Is Not Null)) "
            End If
            If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
                strCreateView = strCreateView & "(配当金データ.配当日 BETWEEN #" & Format(CDate(txt期間自.Text), "yyyy/MM/dd") & "# AND #" & Format(CDate(txt期間至.Text), "yyyy/MM/dd") & "#) "
            End If
            If txt期間自.Text = Nothing And txt期間至.Text <> Nothing Then
                strCreateView = strCreateView & "(配当金データ.配当日 <=#" & Format(CDate(txt期間至.Text), "yyyy/MM/dd") & "#) "
            End If
            strCreateView = strCreateView & " GROUP BY 配当金データ.銘柄コード;"
            Call clsAccessData.executeBySQL(strCreateView)

            ' Groups all trade rows of both 区分 values per stock code. The joined views hold one
            ' row per code, so First() returns that code's value. Codes missing from a view get 0
            ' for shares or dividends, and a single space for 勝敗.
            strSQL = "SELECT 売買データ.銘柄コード, First(売買データ.銘柄名) AS 銘柄名, Sum(売買データ.実損益) AS 実損益の合計, "
            strSQL = strSQL & "Sum(売買データ.取得価額) AS 取得価額の合計, "
            strSQL = strSQL & "First(IIf([株数の合計] Is Not Null,[株数の合計],0)) AS 保有株数, "
            strSQL = strSQL & "Max(IIf([区分]=0,[売買データ].[約定日])) AS 買付日の最大, "
            strSQL = strSQL & "Max(IIf([区分]=1,[売買データ].[約定日])) AS 売却日の最大, "
            strSQL = strSQL & "First(IIf([配当金の合計] Is Not Null,[配当金の合計],0)) AS 配当金合計, "
            strSQL = strSQL & "Min(IIf([区分]=0,[売買データ].[単価])) AS 最小取得単価, "
            strSQL = strSQL & "Max(IIf([区分]=1,[売買データ].[単価])) AS 最大譲渡単価, "
            ' Builds text such as "2勝1敗0分" from the three counts of Q_銘柄別勝敗.
            strSQL = strSQL & "First(IIf([Q_銘柄別勝敗].[銘柄コード] Is Not Null,[勝ち] & ""勝"" & [負け] & ""敗"" & [引分] & ""分"","" "")) AS 勝敗, "
            ' Null when the acquisition sum is zero, which avoids a division by zero. For example,
            ' 実損益 30000 over 取得価額 200000 gives 0.15, shown as 15.0%.
            strSQL = strSQL & "IIf(Sum([取得価額])<>0,(Sum([実損益])/Sum([取得価額]))) AS 回収率, "
            ' Dividends (0 when none) plus realized profit; for example 5000 + 30000 gives 35000.
            strSQL = strSQL & "First(IIf([配当金の合計] Is Not Null,[配当金の合計],0))+Sum([実損益]) AS 配当含み実損益 "
            strSQL = strSQL & "FROM ((売買データ LEFT JOIN Q_銘柄別損益集計_配当金 ON 売買データ.銘柄コード = Q_銘柄別損益集計_配当金.銘柄コード) "
            strSQL = strSQL & "LEFT JOIN Q_銘柄別勝敗 ON 売買データ.銘柄コード = Q_銘柄別勝敗.銘柄コード) "
            ' Q_銘柄別株残数 is not rebuilt here; it supplies 株数の合計 as it currently stands, without the
            ' date filter.
            strSQL = strSQL & "LEFT JOIN Q_銘柄別株残数 ON 売買データ.銘柄コード = Q_銘柄別株残数.銘柄コード "
            ' Same three date cases as the views, applied to every trade row before grouping.
            If txt期間自.Text = Nothing And txt期間至.Text = Nothing Then
                strSQL = strSQL & "WHERE (((売買データ.約定日) Is Not Null)) "
            End If
            If txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
                strSQL = strSQL & "WHERE ((売買データ.約定日 BETWEEN #" & Format(CDate(txt期間自.Text), "yyyy/MM/dd") & "# AND #" & Format(CDate(txt期間至.Text), "yyyy/MM/dd") & "#)) "
            End If
            If txt期間自.Text = Nothing And txt期間至.Text <> Nothing Then
                strSQL = strSQL & "WHERE ((売買データ.約定日 <=#" & Format(CDate(txt期間至.Text), "yyyy/MM/dd") & "#)) "
            End If
            strSQL = strSQL & "GROUP BY 売買データ.銘柄コード "

            ' HAVING keeps only codes whose share count, with Null treated as 0, is nonzero.
            If chk現保有銘柄.Checked Then
                strSQL = strSQL & "HAVING (((First(IIf([株数の合計] Is Not Null,[株数の合計],0)))<>0)) "
            End If
            ' The stock with the largest realized profit comes first.
            strSQL = strSQL & "ORDER BY Sum(売買データ.実損益) DESC;"

            dtsMeiComp = clsAccessData.selectBySQL(strSQL, "Q_銘柄別損益集計")

            dbgMeiComp.SetDataBinding(dtsMeiComp, "Q_銘柄別損益集計")

            ' This is the last row index. An empty result gives -1, the loop never runs, and all
            ' totals stay 0.
            lngDataCnt = BindingContext.Item(dtsMeiComp, "Q_銘柄別損益集計").Count - 1

            ' Column indexes follow the order the column styles were added in
            ' Set_DataGridTableStyle: 3 profit, 4 dividends, 5 profit plus dividends, 6 the hidden
            ' acquisition total. Reordering those styles changes what is summed here.
            For lngCnt = 0 To lngDataCnt
                If Not IsDBNull(dbgMeiComp.Item(lngCnt, 3)) Then
                    decRiekiTotal = decRiekiTotal + dbgMeiComp.Item(lngCnt, 3)
                End If
                If Not IsDBNull(dbgMeiComp.Item(lngCnt, 4)) Then
                    decHaiToukinTotal = decHaiToukinTotal + dbgMeiComp.Item(lngCnt, 4)
                End If
                If Not IsDBNull(dbgMeiComp.Item(lngCnt, 5)) Then
                    decHaitouRiekiTotal = decHaitouRiekiTotal + dbgMeiComp.Item(lngCnt, 5)
                End If
                If Not IsDBNull(dbgMeiComp.Item(lngCnt, 6)) Then
                    decShutokuKingakuTotal = decShutokuKingakuTotal + dbgMeiComp.Item(lngCnt, 6)
                End If
            Next

            ' "#,##0" rounds to whole units with thousands separators. Each total is coloured red
            ' when negative, black when zero and blue when positive.
            txt損益計.Text = Format(decRiekiTotal, "#,##0")
            If decRiekiTotal < 0 Then txt損益計.ForeColor = Color.Red
            If decRiekiTotal = 0 Then txt損益計.ForeColor = Color.Black
            If decRiekiTotal > 0 Then txt損益計.ForeColor = Color.Blue

            txt配当金計.Text = Format(decHaiToukinTotal, "#,##0")
            If decHaiToukinTotal < 0 Then txt配当金計.ForeColor = Color.Red
            If decHaiToukinTotal = 0 Then txt配当金計.ForeColor = Color.Black
            If decHaiToukinTotal > 0 Then txt配当金計.ForeColor = Color.Blue

            txt実損益計.Text = Format(decHaitouRiekiTotal, "#,##0")
            If decHaitouRiekiTotal < 0 Then txt実損益計.ForeColor = Color.Red
            If decHaitouRiekiTotal = 0 Then txt実損益計.ForeColor = Color.Black
            If decHaitouRiekiTotal > 0 Then txt実損益計.ForeColor = Color.Blue

            ' The overall ratio is recomputed from the summed totals, not by averaging the per-row
            ' ratios. For example, 30000 profit over 600000 acquisition shows 5.0%.
            If decShutokuKingakuTotal <> 0 Then

                txt回収率計.Text = Format(decRiekiTotal / decShutokuKingakuTotal, "0.0%")
                If decRiekiTotal / decShutokuKingakuTotal < 0 Then txt回収率計.ForeColor = Color.Red
                If decRiekiTotal / decShutokuKingakuTotal = 0 Then txt回収率計.ForeColor = Color.Black
                If decRiekiTotal / decShutokuKingakuTotal > 0 Then txt回収率計.ForeColor = Color.Blue

            Else

                ' With no acquisition cost the ratio box shows 0 in black.
                txt回収率計.Text = 0
                txt回収率計.ForeColor = Color.Black

            End If


        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw New Exception(oExcept.ToString)
        Finally
            ' Runs whether or not the query succeeded; the dataset is disposed after it has been
            ' bound to the grid.
            If Not dtsMeiComp Is Nothing Then dtsMeiComp.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Defines the grid's visible columns and their order, which the totals loop in FilterMake
    ''' relies on. It also sets the header and caption colours.
    ''' </summary>
    Private Sub Set_DataGridTableStyle()

        Dim oDataGridTableStyle As New DataGridTableStyle
        Dim oColumnStyle As DataGridTextBoxColumn
        Dim ocolBackColor As MyColorColumn

        Try

            oDataGridTableStyle.MappingName = "Q_銘柄別損益集計"
            oDataGridTableStyle.HeaderBackColor = Color.FromArgb(153, 204, 204)
            oDataGridTableStyle.HeaderForeColor = Color.FromArgb(0, 0, 255)

            oColumnStyle = New DataGridTextBoxColumn
            With oColumnStyle
                ' No column in the query result is named damy.
                .MappingName = "damy"
                .HeaderText = "銘柄ｺｰﾄﾞ"
                .Alignment = HorizontalAlignment.Center
                .Width = 75
                .NullText = 0
            End With
            oDataGridTableStyle.GridColumnStyles.Add(oColumnStyle)
            oColumnStyle = Nothing

            oColumnStyle = New DataGridTextBoxColumn
            With oColumnStyle
                .MappingName = "銘柄名"
                .HeaderText = "銘柄名"
                .Width = 150
                .NullText = ""
            End With
            oDataGridTableStyle.GridColumnStyles.Add(oColumnStyle)
            oColumnStyle = Nothing
        
            oColumnStyle = New DataGridTextBoxColumn
            With oColumnStyle
                .MappingName = "勝敗"
                .HeaderText = "勝敗"
                .Width = 75
                .NullText = ""
            End With
            oDataGridTableStyle.GridColumnStyles.Add(oColumnStyle)
            oColumnStyle = Nothing

            ' Profit, dividends, profit plus dividends and the ratio use MyColorColumn; the profit
            ' columns also set ColBackColor.
            ocolBackColor = New MyColorColumn
            With ocolBackColor
                .MappingName = "実損益の合計"
                .HeaderText = "損益"
                .Format = "#,##0"
                .Alignment = HorizontalAlignment.Right
                .Width = 75
                .NullText = 0
                .ColBackColor = Color.FromArgb(202, 255, 202)
            End With
            oDataGridTableStyle.GridColumnStyles.Add(ocolBackColor)
            ocolBackColor = Nothing

            ocolBackColor = New MyColorColumn
            With ocolBackColor
                .MappingName = "配当金合計"
                .HeaderText = "配当金"
                .Format = "#,##0"
                .Alignment = HorizontalAlignment.Right
                .Width = 75
                .NullText = 0
                .ColBackColor = Color.FromArgb(210, 255, 255)
            End With
            oDataGridTableStyle.GridColumnStyles.Add(ocolBackColor)
            ocolBackColor = Nothing

            ocolBackColor = New MyColorColumn
            With ocolBackColor
                .MappingName = "配当含み実損益"
                .HeaderText = "損益＋配当金"
                .Format = "#,##0"
                .Alignment = HorizontalAlignment.Right
                .Width = 75
                .NullText = 0
                .ColBackColor = Color.FromArgb(202, 255, 202)
            End With
            oDataGridTableStyle.GridColumnStyles.Add(ocolBackColor)
            ocolBackColor = Nothing

            ' Width 0 hides this column while keeping it at index 6, where FilterMake reads it for
            ' the overall ratio.
            oColumnStyle = New DataGridTextBoxColumn
            With oColumnStyle
                .MappingName = "取得価額の合計"
                .HeaderText = ""
                .Format = "#,##0"
                .Alignment = HorizontalAlignment.Center
                .Width = 0
                .NullText = 0
            End With
            oDataGridTableStyle.GridColumnStyles.Add(oColumnStyle)
            oColumnStyle = Nothing
            

            ' This MyColorColumn sets no ColBackColor.
            ocolBackColor = New MyColorColumn
            With ocolBackColor
                .MappingName = "回収率"
                .HeaderText = "回収率"
                .Format = "0.0%"
                .Alignment = HorizontalAlignment.Right
                .Width = 55
                .NullText = 0
            End With
            oDataGridTableStyle.GridColumnStyles.Add(ocolBackColor)
            ocolBackColor = Nothing

            oColumnStyle = New DataGridTextBoxColumn
            With oColumnStyle
                .MappingName = "保有株数"
                .HeaderText = "保有株数"
                .Format = "#,##0"
                .Alignment = HorizontalAlignment.Right
                .Width = 75
                .NullText = 0
            End With
            oDataGridTableStyle.GridColumnStyles.Add(oColumnStyle)
            oColumnStyle = Nothing

            oColumnStyle = New DataGridTextBoxColumn
            With oColumnStyle
                ' The Max of buy (区分 = 0) and sell (区分 = 1) dates shows as yyyy/MM/dd, or blank
                ' when the code has none.
                .MappingName = "買付日の最大"
                .HeaderText = "最終買付日"
                .Format = "yyyy/MM/dd"
                .Alignment = HorizontalAlignment.Center
                .Width = 75
                .NullText = ""
            End With
            oDataGridTableStyle.GridColumnStyles.Add(oColumnStyle)
            oColumnStyle = Nothing


            oColumnStyle = New DataGridTextBoxColumn
            With oColumnStyle
                .MappingName = "売却日の最大"
                .HeaderText = "最終売却日"
                .Format = "yyyy/MM/dd"
                .Alignment = HorizontalAlignment.Center
                .Width = 75
                .NullText = ""
            End With
            oDataGridTableStyle.GridColumnStyles.Add(oColumnStyle)
            oColumnStyle = Nothing

            ' After each Add the variable is set to Nothing, so the Finally block below does not
            ' dispose styles that the grid now holds. Only an object left half-built by an
            ' exception gets disposed.
            dbgMeiComp.TableStyles.Add(oDataGridTableStyle)
            oDataGridTableStyle = Nothing
            dbgMeiComp.CaptionBackColor = Color.FromArgb(153, 204, 204)

        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Throw New Exception(oExcept.ToString)
        Finally
            If Not oDataGridTableStyle Is Nothing Then oDataGridTableStyle.Dispose()
            If Not oColumnStyle Is Nothing Then oColumnStyle.Dispose()
            If Not ocolBackColor Is Nothing Then ocolBackColor.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' An empty box is accepted; any other text that is not a date cancels validation, which keeps
    ''' focus in the box.
    ''' </summary>
    Private Sub txt期間自_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txt期間自.Validating

        With txt期間自
            If .Text <> "" AndAlso Not IsDate(.Text) Then
                MessageBox.Show("正しい日付を入力してください。", "銘柄別損益集計")
                e.Cancel = True
                Exit Sub
            End If
        End With

    End Sub

    ''' <summary>
    ''' Same rule as the start-date box: empty is allowed, and any other text must parse as a date.
    ''' </summary>
    Private Sub txt期間至_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txt期間至.Validating

        With txt期間至
            If .Text <> "" AndAlso Not IsDate(.Text) Then
                MessageBox.Show("正しい日付を入力してください。", "銘柄別損益集計")
                e.Cancel = True
                Exit Sub
            End If
        End With

    End Sub


    ''' <summary>
    ''' A start date with no end date is rejected, and so is a start later than the end. Equal dates
    ''' pass and filter to that single day through the inclusive BETWEEN. An end date alone, or both
    ''' boxes empty, passes straight to FilterMake.
    ''' </summary>
    Private Sub btn集計_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn集計.Click


        If txt期間自.Text <> Nothing And txt期間至.Text = Nothing Then
            MessageBox.Show("至日付を入力してください。", "銘柄別損益集計")
            txt期間至.Focus()
            Exit Sub
        ElseIf txt期間自.Text <> Nothing And txt期間至.Text <> Nothing Then
            If CType(txt期間自.Text, Date) > CType(txt期間至.Text, Date) Then
                MessageBox.Show("期間自より大きい日付を入力してください。", "銘柄別損益集計")
                txt期間至.Focus()
                Exit Sub
            End If
        End If

        Call FilterMake()
    End Sub

    Private Sub chk現保有銘柄_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk現保有銘柄.Click
        ' Reruns with the current dates, through the same checks as btn集計_Click.
        Call btn集計_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Rewrites any parsable date as yyyy/MM/dd, so the box text has a fixed form. Invalid text is
    ''' left as typed for the Validating handler to reject.
    ''' </summary>
    Private Sub txt期間自_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間自.LostFocus
        With txt期間自
            If IsDate(.Text) Then
                .Text = Format(CType(.Text, Date), "yyyy/MM/dd")
            Else
                '処理なし
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same normalisation as the start-date box.
    ''' </summary>
    Private Sub txt期間至_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt期間至.LostFocus
        With txt期間至
            If IsDate(.Text) Then
                .Text = Format(CType(.Text, Date), "yyyy/MM/dd")
            Else
                '処理なし
            End If
        End With
    End Sub

    Private Sub mnuMenuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMenuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter is turned into a Tab keystroke, moving focus to the next control. Returning True stops
    ''' the Enter key from going any further. All other keys keep their normal handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Select Case keyData
            Case Keys.Return
                SendKeys.Send("{TAB}")
                Return True
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

End Class
