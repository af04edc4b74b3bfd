''' <summary>
''' Computes the average acquisition cost for one stock code by replaying 売買データ rows in 約定日, ID
''' order. Rows with 区分 0 accumulate shares, amount and a buy count. Each 区分 1 row prices its shares
''' from those buys, blended with the unit price carried from the previous sale, then writes 取得単価,
''' 取得価額 and 譲渡損益 into that row and resets the buy totals. The same results are returned through the
''' ByRef arguments, and the walk stops after the sale whose ID equals the given ID.
''' </summary>
Module mdlGetPriceComp
    '取得価額の算出用モジュール
    '銘柄コードを指定します
    '戻り値として、取得単価又は取得価額を返します。
    '
    '以下の処理により、古い記録(単価の異なる複数行の株式取引き)もサポートします。
    '  ver02変更箇所
    '1.一度売却が行われることで改札処理とし、その時点で改札された
    '  数量を対象とした加重平均により、取得単価を計算する。
    '2.改札中に同一期間内に複数回の購入行為があった場合も考慮する。

    'ds:データセット
    'mcode:銘柄コード/取得単価:ref/取得価額:ref
    '取得したデータは参照元に戻されます。
    '取得価額と単価の算出に差異値が発生するとき:主に端数処理を行うとき
    ' 1.取得単価から取得価額を算出する。
    ' 2.取得価額から取得単価を算出する。
    'この2種類のうちのいずれかをプロシジャ内での計算で採用する必要がある。
    'なぜならば毎回計算のたびに変化してしまうからである。(初回計算の後)
    'このモジュールでは取得価額を基準とする。つまり購入時点での
    '株数/金額(購入額)から単価を逆算する。そして単価が判明している
    '売却分が発生し、計算が行われる事で、譲渡損益を確定し、計算元に返す。
    '
    ':買いを検出して、単価を置き換える
    ':売りを検出した場合には、単価が確定している事が前提であるが、
    ' 単価が異なるもの及び売却株数以上の株数を所持している場合
    ' 単価を加重平均により算出する必要がある。
    Function GetPriceComp(ByVal ds As DataSet, ByVal ALL As Boolean, _
                ByVal mcode As String, ByVal ID As Long, _
                ByRef 取得単価 As Decimal, ByRef 取得価額 As Decimal)
        '状況情報読み込み
        '処理区分(取得価額のモード)
        '  1.直前の情報(初期値:登録に使う)
        '  2.全ての情報(全登録再計算)
        Dim objFrac As clsFraction
        Dim dvStock As DataView
        Dim lngLoopCount As Long
        '前回循環時の、該当銘柄の累計株数
        Dim lngSongStockCount As Long
        '---
        '現在のデータから抽出した、前回までの平均単価
        Dim lngSongStockCount_SUB As Long
        Dim decSongStockAvePrice_SUB As Decimal
        Dim lngKouStockCount As Long
        Dim decKouMoneySum As Decimal
        Dim lngBuyCount As Long
        Dim strBefore As String

        Try
            ' The running totals depend on this order: 約定日 first, with ID breaking ties within a
            ' day.
            dvStock = New DataView(ds.Tables("売買データ"), "銘柄コード='" & mcode & "'", "約定日,ID", DataViewRowState.CurrentRows)
            objFrac = New clsFraction
            'Stock: 該当データが累積しているデータバッファ
            For lngLoopCount = 0 To dvStock.Count - 1
                ' A change of 銘柄コード resets every running total. Because the view holds a single
                ' code, this only matters on the first row.
                If strBefore <> dvStock(lngLoopCount)("銘柄コード") Then
                    lngSongStockCount = 0
                    lngSongStockCount_SUB = 0
                    decSongStockAvePrice_SUB = 0

                    decKouMoneySum = 0
                    lngKouStockCount = 0
                    lngBuyCount = 0

                    strBefore = dvStock(lngLoopCount)("銘柄コード")
                End If

                '株売買データ
                'Key: 銘柄コード(m)
                'SubKey: 売買区分(n)/株数(s)/譲渡損益(x)/金額(y)
                'Value: 累積株数/総額
                '買い:区分=0:累積
                '売り:区分=1:一次差分と評価の計算:以降累積=0
                Select Case dvStock(lngLoopCount)("区分")
                    Case 0  '購入:累積
                        ' lngSongStockCount tracks the shares still held, while lngKouStockCount
                        ' and decKouMoneySum cover only the buys since the last sale.
                        lngSongStockCount = lngSongStockCount + dvStock(lngLoopCount)("株数")
                        decKouMoneySum = decKouMoneySum + dvStock(lngLoopCount)("金額")
                        lngKouStockCount = lngKouStockCount + dvStock(lngLoopCount)("株数")
                        lngBuyCount = lngBuyCount + 1
                    ' A sale with buys since the last one and nothing carried
                    ' (lngSongStockCount_SUB = 0) takes decKouMoneySum / lngKouStockCount as its
                    ' unit price, rounded through clsFraction. For example, 100 shares for 50,000
                    ' plus 100 shares for 70,000 give 600.
                    Case 1
                        '売却
                        If lngBuyCount > 0 Then
                            '売却設定
                            'トリガーは変数の移動を行わせるのみとする
                            If lngSongStockCount_SUB = 0 Then
                                'ここでの計算で取得単価が決定している必要がある
                                If lngKouStockCount <> 0 Then
                                    '取得単価
                                    objFrac.pl数値 = decKouMoneySum / lngKouStockCount
                                    objFrac.pl桁数 = 0
                                    objFrac.pl端数処理 = 3
                                    objFrac.端数処理()
                                    取得単価 = objFrac.pg結果
                                End If

                                ' If exactly one buy is sold in full, 取得価額 is the bought amount
                                ' itself, free of unit-price rounding. Otherwise it is the rounded
                                ' unit price times the shares sold.
                                If lngBuyCount = 1 Then
                                    If lngKouStockCount = dvStock(lngLoopCount)("株数") Then
                                        '等しい場合
                                        取得価額 = decKouMoneySum
                                    Else
                                        '取得価額
                                        取得価額 = 取得単価 * dvStock(lngLoopCount)("株数")
                                    End If
                                Else
                                    '取得価額
                                    取得価額 = 取得単価 * dvStock(lngLoopCount)("株数")
                                End If
                            Else
                                '取得単価
                                If lngSongStockCount_SUB + lngKouStockCount <> 0 Then
                                    ' Carried shares are valued at the previous unit price and
                                    ' blended with the new buys. For example, 100 held at 600 plus
                                    ' 100 bought for 80,000 gives (60,000 + 80,000) / 200 = 700.
                                    objFrac.pl数値 = ((decSongStockAvePrice_SUB * lngSongStockCount_SUB) + decKouMoneySum) / (lngSongStockCount_SUB + lngKouStockCount)
                                    objFrac.pl桁数 = 0
                                    objFrac.pl端数処理 = 3
                                    objFrac.端数処理()
                                    取得単価 = objFrac.pg結果
                                End If
                                '取得価額
                                取得価額 = 取得単価 * dvStock(lngLoopCount)("株数")
                            End If

                            dvStock(lngLoopCount)("取得単価") = 取得単価
                            dvStock(lngLoopCount)("取得価額") = 取得価額
                            ' 譲渡損益 is the sale 金額 minus the 取得価額 just written to the row.
                            dvStock(lngLoopCount)("譲渡損益") = dvStock(lngLoopCount)("金額") - dvStock(lngLoopCount)("取得価額")
                        Else
                            '再計画・再計算モード
                            '売却:2度目の売却:改札残の数量分を指定単価で計算
                            If lngSongStockCount_SUB > 0 Then
                                ' A sale with no buys since the previous sale reuses the carried
                                ' unit price, since the expression reduces to
                                ' decSongStockAvePrice_SUB. With nothing carried, both results are
                                ' 0.
                                If lngSongStockCount_SUB <> 0 Then
                                    '取得単価
                                    objFrac.pl数値 = (decSongStockAvePrice_SUB * lngSongStockCount_SUB) / lngSongStockCount_SUB
                                    objFrac.pl桁数 = 0
                                    objFrac.pl端数処理 = 3
                                    objFrac.端数処理()
                                    取得単価 = objFrac.pg結果
                                End If
                                '取得価額
                                取得価額 = 取得単価 * dvStock(lngLoopCount)("株数")
                            Else
                                取得単価 = 0
                                取得価額 = 0
                            End If

                            dvStock(lngLoopCount)("取得単価") = 取得単価
                            dvStock(lngLoopCount)("取得価額") = 取得価額
                            dvStock(lngLoopCount)("譲渡損益") = dvStock(lngLoopCount)("金額") - dvStock(lngLoopCount)("取得価額")
                        End If

                        'lngSongStockCount=加算---売却行為による総数の一次減少で差分を表現
                        lngSongStockCount = lngSongStockCount - dvStock(lngLoopCount)("株数")
                        '売却行為の決定と合わせ、総数の確定が行われる。平均計算で使用する
                        lngSongStockCount_SUB = lngSongStockCount
                        '次回の平均計算で必要な平均単価
                        decSongStockAvePrice_SUB = 取得単価
                        '売却後はデフォルトにもどす
                        decKouMoneySum = 0
                        ' After each sale, the remaining shares and the unit price just used
                        ' become the carried basis for the next sale, and the buy totals restart
                        ' at zero.
                        lngKouStockCount = 0
                        lngBuyCount = 0

                        ' Only sale rows are tested against ID. If no sale matches, the loop runs
                        ' to the end and the ByRef results hold the last sale's values, or stay as
                        ' passed in when there is no sale.
                        If ID = dvStock(lngLoopCount)("ID") Then
                            Exit For
                        End If
                End Select
            Next lngLoopCount

        Catch ex As Exception
            ' Errors are shown to the user and then rethrown wrapped, so callers must still handle
            ' them.
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
            objFrac = Nothing
        End Try
    End Function

End Module
