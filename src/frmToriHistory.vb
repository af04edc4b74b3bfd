''' <summary>
''' Shows the trade history held in the 売買データ table in a styled grid. A caller may set plMeiCode
''' before the form loads to limit rows to one stock code. On load, the SQL is built, the rows are
''' fetched through clsAccessData.selectBySQL, a table style is installed, and only then is the data
''' bound. The property value is read only in Load, so it must be set before the form is shown.
''' </summary>
Public Class frmToriHistory
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' An empty value or "0000" means no filter. VB string comparison treats Nothing as "", so an
    ''' unset value also lists every stock.
    ''' </summary>
    Private p_MeiCode As String
    ' 取引履歴画面に行く時の引数で銘柄を指定してあるとき

    Public WriteOnly Property plMeiCode() As String
        Set(ByVal value As String)
            p_MeiCode = value
        End Set
    End Property

    ''' <summary>
    ''' For 区分=0 (buy) the query yields 摘要 "買い", 受渡金額 = -金額 and 損益 Null. Other rows yield "売り", +金額
    ''' and 実損益. Example: a buy with 金額 100000 shows -100,000 and a 損益 of 0, through the column's
    ''' NullText. Rows sort by 約定日 and then by ID, so same-day trades keep their entry order.
    ''' </summary>
    Private Sub frmToriHistory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dsTemp As DataSet
        Try
            Dim strSQL As String
            ' SQL文を生成
            If p_MeiCode <> "0000" And p_MeiCode <> "" Then
                ' 売買データのID順であって約定日順ではない
                ' そのため、約定日でソートする 2001/12/16
                ' SQL文の変更 2003/03/05
                strSQL = "SELECT 売買データ.*, IIf([区分]=0,""買い"",""売り"") AS 摘要, IIf([区分]=0,-[金額],[金額]) AS 受渡金額, IIf([区分]=0,Null,[実損益]) AS 損益 FROM 売買データ WHERE 銘柄コード = '" & p_MeiCode.Replace("'", "''") & "' ORDER BY 売買データ.約定日, 売買データ.ID"
            Else
                strSQL = "SELECT 売買データ.*, IIf([区分]=0,""買い"",""売り"") AS 摘要, IIf([区分]=0,-[金額],[金額]) AS 受渡金額, IIf([区分]=0,Null,[実損益]) AS 損益 FROM 売買データ ORDER BY 売買データ.約定日, 売買データ.ID"
            End If
            ' 検索
            dsTemp = clsAccessData.selectBySQL(strSQL, "売買データ")
            ' The style must exist before binding. Its MappingName "売買データ" matches the table name
            ' passed to selectBySQL. Without a matching style, the grid falls back to its default
            ' columns.
            Set_DataGridTableStyle()
            '並び変えたテーブルをコントロールへデータバインドする 2001/12/19
            dbgToriHistory.SetDataBinding(dsTemp, "売買データ")
        Catch ex As Exception
            ' The error is shown to the user and then rethrown with its full text, so the failure
            ' still reaches whoever opened the form.
            MessageBox.Show(ex.Message)
            Throw New System.Exception(ex.ToString())

        Finally
            ' dsTemp stays Nothing if selectBySQL threw before assigning it.
            If Not dsTemp Is Nothing Then
                dsTemp.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Only the nine columns added here appear, in this order. Other fields from SELECT * stay
    ''' hidden. The MappingNames 摘要, 受渡金額 and 損益 must match the aliases in the load query.
    ''' </summary>
    Private Sub Set_DataGridTableStyle()
        Dim tStyle As New DataGridTableStyle()
        Dim tCStyle As DataGridTextBoxColumn

        Try
            tStyle.MappingName = "売買データ"
            ' DataGridコントロールのスタイルを設定する
            tStyle.AlternatingBackColor = Color.FromArgb(240, 240, 240)
            tStyle.HeaderBackColor = Color.FromArgb(153, 204, 204)
            tStyle.HeaderForeColor = Color.FromArgb(0, 0, 255)

            ' DataGridコントロールの列の形式を設定する
            ' 約定日
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "約定日"
            tCStyle.HeaderText = "約定日"
            tCStyle.Format = "yyyy/MM/dd"
            tCStyle.Alignment = HorizontalAlignment.Center
            tCStyle.Width = 75
            tCStyle.NullText = ""
            tStyle.GridColumnStyles.Add(tCStyle)
            ' The column now belongs to the style. Clearing the variable keeps the Finally block
            ' from disposing a column in use.
            tCStyle = Nothing
            ' 摘要
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "摘要"
            tCStyle.HeaderText = "摘要"
            tCStyle.Alignment = HorizontalAlignment.Center
            tCStyle.Width = 75
            tCStyle.NullText = ""
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing
            ' 銘柄名
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "銘柄名"
            tCStyle.HeaderText = "銘柄名"
            tCStyle.Width = 150
            tCStyle.NullText = ""
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing
            ' 株数
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "株数"
            tCStyle.HeaderText = "株数"
            ' Numbers get thousands separators, e.g. 1234567 displays as 1,234,567.
            tCStyle.Format = "#,##0"
            tCStyle.Alignment = HorizontalAlignment.Right
            tCStyle.Width = 75
            ' A null numeric cell shows "0". This is how the null 損益 on buy rows appears.
            tCStyle.NullText = CStr(0)
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing
            ' 単価
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "単価"
            tCStyle.HeaderText = "単価"
            tCStyle.Format = "#,##0"
            tCStyle.Alignment = HorizontalAlignment.Right
            tCStyle.Width = 75
            tCStyle.NullText = CStr(0)
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing
            ' 手数料
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "手数料"
            tCStyle.HeaderText = "手数料"
            tCStyle.Format = "#,##0"
            tCStyle.Alignment = HorizontalAlignment.Right
            tCStyle.Width = 75
            tCStyle.NullText = CStr(0)
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing
            ' 受渡金額
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "受渡金額"
            tCStyle.HeaderText = "受渡金額"
            tCStyle.Format = "#,##0"
            tCStyle.Alignment = HorizontalAlignment.Right
            tCStyle.Width = 75
            tCStyle.NullText = CStr(0)
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing
            ' 損益
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "損益"
            tCStyle.HeaderText = "損益"
            tCStyle.Format = "#,##0"
            tCStyle.Alignment = HorizontalAlignment.Right
            tCStyle.Width = 75
            tCStyle.NullText = CStr(0)
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing
            ' メモ欄
            tCStyle = New DataGridTextBoxColumn
            tCStyle.MappingName = "メモ欄"
            tCStyle.HeaderText = "メモ欄"
            tCStyle.Width = 150
            tCStyle.NullText = ""
            tStyle.GridColumnStyles.Add(tCStyle)
            tCStyle = Nothing

            ' テーブルスタイルの追加
            dbgToriHistory.TableStyles.Add(tStyle)
            ' The grid now holds the style, so the reference is cleared to keep Finally from
            ' disposing it.
            tStyle = Nothing

            dbgToriHistory.CaptionBackColor = Color.FromArgb(153, 204, 204)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New System.Exception(ex.ToString())

        Finally
            ' These references are still set only when an exception struck before the object was
            ' handed over, so only orphaned objects get disposed.
            If Not tStyle Is Nothing Then
                tStyle.Dispose()
            End If
            If Not tCStyle Is Nothing Then
                tCStyle.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Empty handler; closing the form runs no extra steps.
    ''' </summary>
    Private Sub frmToriHistory_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    End Sub

End Class
