''' <summary>
''' Rounds pl数値 to pl桁数 decimals by pl端数処理 (1 切り捨て, 2 切り上げ, 3 四捨五入) and leaves the
''' result in pg結果.
''' </summary>
Public Class clsFraction

    Public pl数値 As Decimal
    Public pl桁数 As Integer
    Public pl端数処理 As Integer
    Public pg結果 As Decimal

    Public Sub 端数処理()
        Dim scale As Decimal = CDec(10 ^ pl桁数)
        Select Case pl端数処理
            Case 1
                pg結果 = Decimal.Truncate(pl数値 * scale) / scale
            Case 2
                pg結果 = Decimal.Truncate(pl数値 * scale)
                If pg結果 <> pl数値 * scale Then pg結果 += Math.Sign(pl数値)
                pg結果 = pg結果 / scale
            Case Else
                pg結果 = Math.Round(pl数値, pl桁数, MidpointRounding.AwayFromZero)
        End Select
    End Sub

End Class
