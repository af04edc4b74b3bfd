''' <summary>
''' The program's access to its data file. Every caller gets a new, closed connection or a
''' filled data set; each member opens and closes its own connection.
''' </summary>
Module clsAccessData

    Public Function getSqlConn() As OleDb.OleDbConnection
        Return New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
            IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "kabu.mdb"))
    End Function

    Public Function selectBySQL(ByVal sql As String, ByVal tableName As String) As DataSet
        Dim ds As New DataSet
        ' Fill opens the closed connection itself and closes it again
        Using da As New OleDb.OleDbDataAdapter(sql, getSqlConn())
            da.Fill(ds, tableName)
        End Using
        Return ds
    End Function

    Public Sub executeBySQL(ByVal sql As String)
        Dim cn As OleDb.OleDbConnection = getSqlConn()
        Try
            cn.Open()
            Dim cm As New OleDb.OleDbCommand(sql, cn)
            cm.ExecuteNonQuery()
        Finally
            cn.Close()
        End Try
    End Sub

End Module
