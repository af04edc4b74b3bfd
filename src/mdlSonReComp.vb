''' <summary>
''' Recomputes tax, net result and recovery rate for every sale row (区分 1) of one code in 売買データ,
''' updating the DataSet in place. It reads the 譲渡損益 already stored on each row, so GetPriceComp
''' must have written those first. The tax amounts come from TransTaxComp.
''' </summary>
Module mdlSonReComp
    ''''''''''''''''''''''''''''''''''''''''''''''''
    '指定した銘柄の全ての売却株式の
    '損益を再計算する
    ' ds:データセット
    '①銘柄コードを検索し、該当する売却データを捜す
    '②約定日, ID順 によるソート
    'mcode:コード
    '''''''''''''''''''''''''''''''''''''''''''''''
    Function SonReComp(ByVal ds As DataSet, ByVal mcode As String, ByVal bZei As Boolean)
        Try
            Dim dvStock As DataView
            Dim lngLoopCount As Long
            Dim tempSho As Decimal
            Dim tempChu As Decimal

            dvStock = New DataView(ds.Tables("売買データ"), "銘柄コード='" & mcode & "' AND 区分=1", "約定日,ID", DataViewRowState.CurrentRows)

            'Stock: 該当データが累積しているデータバッファ
            For lngLoopCount = 0 To dvStock.Count - 1
                ' Rows with a 金額 of 0 are skipped and keep their previous values.
                If dvStock(lngLoopCount)("金額") <> 0 Then

                    '所得税・住民税の再計算と再設定
                    If bZei = True Then
                        ' TransTaxComp returns both taxes through tempSho and tempChu. When bZei
                        ' is False they are zeroed instead, so 実損益 equals 譲渡損益.
                        TransTaxComp(CDate(dvStock(lngLoopCount)("約定日")), CDec(dvStock(lngLoopCount)("譲渡損益")), tempSho, tempChu)
                        dvStock(lngLoopCount)("所得税") = tempSho
                        dvStock(lngLoopCount)("住民税") = tempChu
                    Else
                        dvStock(lngLoopCount)("所得税") = 0
                        dvStock(lngLoopCount)("住民税") = 0
                    End If
                    '実損益の再設定
                    dvStock(lngLoopCount)("実損益") = dvStock(lngLoopCount)("譲渡損益") - dvStock(lngLoopCount)("所得税") - dvStock(lngLoopCount)("住民税")

                    '回収率の再計算と再設定
                    If dvStock(lngLoopCount)("取得価額") > 0 Then
                        ' 回収率 is the net result over cost: 実損益 9,000 on a 取得価額 of 60,000 gives
                        ' 0.15. The field is left unchanged when 取得価額 is not positive.
                        dvStock(lngLoopCount)("回収率") = dvStock(lngLoopCount)("実損益") / dvStock(lngLoopCount)("取得価額")
                    End If
                End If
            Next lngLoopCount
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw New Exception(ex.ToString)
        Finally
        End Try
    End Function

End Module
