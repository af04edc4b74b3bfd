''' <summary>
''' Computes income tax and resident tax on a positive 譲渡損益, using rates from 税区分マスタ read over one
''' OleDb connection. Row 税区分 1 supplies the income-tax rate and row 税区分 2 the resident-tax rate.
''' Each uses 新税率 when 約定日 is on or after 適用年月日 and 旧税率 otherwise. The rate is a percentage, and the
''' product is rounded through clsFraction. Results return through the ByRef arguments and are 0
''' when the gain is not positive or the rate row is absent.
''' </summary>
Module mdlTransTaxComp
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '所得税及び住民税の計算
    ' 約定日:年月日/ 譲渡損益:譲渡損益 /
    ' 所得税:参照渡し/ 住民税:参照渡し
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function TransTaxComp(ByVal 約定日 As Date, ByVal 譲渡損益 As Decimal, _
                ByRef 所得税 As Decimal, ByRef 住民税 As Decimal)
        Dim objFrac As clsFraction

        Dim objcn As New OleDb.OleDbConnection
        Dim objcm As New OleDb.OleDbCommand
        Dim objdr As OleDb.OleDbDataReader
        Dim a対象年月日 As Date
        Dim a所得税率 As Single
        Dim a住民税率 As Single

        Try
            objcn = clsAccessData.getSqlConn
            objcm.Connection = objcn
            objcn.Open()

            '現在の所得税率を検索する。
            objcm.CommandText = "SELECT * FROM 税区分マスタ WHERE 税区分 = @taxkubun"
            objcm.Parameters.Add(New OleDb.OleDbParameter("@taxkubun", OleDb.OleDbType.BigInt))
            ' Only the first row read for each 税区分 is used.
            objcm.Parameters("@taxkubun").Value = 1
            objdr = objcm.ExecuteReader
            If objdr.Read Then
                If 譲渡損益 > 0 Then
                    objFrac = New clsFraction
                    a対象年月日 = CDate(objdr("適用年月日"))
                    If 約定日 >= a対象年月日 Then
                        '新税率
                        a所得税率 = CSng(objdr("新税率"))
                    Else
                        '旧税率
                        a所得税率 = CSng(objdr("旧税率"))
                    End If
                    '計算
                    objFrac.pl数値 = (譲渡損益 * (CDec(a所得税率) / 100))
                    ' A gain of 100,000 at a rate of 15 gives 15,000 before rounding with mode 1
                    ' and 桁数 0.
                    objFrac.pl桁数 = 0
                    objFrac.pl端数処理 = 1
                    objFrac.端数処理()
                    所得税 = objFrac.pg結果
                    ' The reader must be closed before the second query because the same OleDb
                    ' connection is reused for it.
                    If Not objdr Is Nothing Then
                        objdr.Close()
                    End If

                    '現在の住民税率を検索する。
                    objcm = Nothing
                    ' A fresh command with its own parameter collection is built for 税区分 2.
                    objcm = New OleDb.OleDbCommand
                    objcm.Connection = objcn
                    objcm.CommandText = "SELECT * FROM 税区分マスタ WHERE 税区分 = @taxkubun"
                    objcm.Parameters.Add(New OleDb.OleDbParameter("@taxkubun", OleDb.OleDbType.BigInt))
                    objcm.Parameters("@taxkubun").Value = 2
                    objdr = objcm.ExecuteReader
                    If objdr.Read Then
                        a対象年月日 = CDate(objdr("適用年月日"))
                        If 約定日 >= a対象年月日 Then
                            '新税率
                            a住民税率 = CSng(objdr("新税率"))
                        Else
                            '旧税率
                            a住民税率 = CSng(objdr("旧税率"))
                        End If
                        objFrac.pl数値 = (譲渡損益 * (CDec(a住民税率) / 100))
                        objFrac.pl桁数 = 0
                        objFrac.pl端数処理 = 1
                        objFrac.端数処理()
                        住民税 = objFrac.pg結果
                        objFrac = Nothing
                    Else
                        住民税 = 0
                    End If
                Else
                    所得税 = 0
                    住民税 = 0
                End If
            Else
                所得税 = 0
                住民税 = 0
            End If
        Catch ex As Exception
            ' Callers receive only the original message. Finally still closes the reader and the
            ' connection.
            Throw New Exception(ex.Message)
        Finally
            If Not objcm Is Nothing Then
                objcm.Dispose()
            End If
            If Not objdr Is Nothing Then
                objdr.Close()
            End If
            If Not objcn Is Nothing Then
                objcn.Close()
            End If
            If Not objFrac Is Nothing Then
                objFrac = Nothing
            End If
        End Try
    End Function

End Module
