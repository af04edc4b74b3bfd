' Part of the stand-in for the Jet engine (see OleDb.vb): turns the Jet SQL that the program sends
' into SQLite's, converts parameter values into what the data file stores, and reads rows back
' with Jet's column types. Dates are stored as text, "yyyy/MM/dd" with " HH:mm:ss" when there is a
' time, so that the text of Format(…) & "01" is the same day as a date parameter or a #…# literal.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetSql

        Private ReadOnly Tokens As New Regex("'(?:[^']|'')*'|""(?:[^""]|"""")*""|#[^#]*#|\[[^\]]*\]|@\w+|\w+|\s+|.")
        Private ReadOnly DateForms As String() = {"yyyy\/MM\/dd", "yyyy\/MM\/dd HH:mm:ss"}
        Private _registered As Boolean

        ''' <summary>Jet's First aggregate: the value of the group's first row.</summary>
        <SqliteFunction(Name:="First", Arguments:=1, FuncType:=FunctionType.Aggregate)>
        Public Class JetFirst
            Inherits SqliteFunction

            Public Overrides Sub [Step](ByVal args As Object(), ByVal stepNumber As Integer, ByRef contextData As Object)
                If stepNumber = 1 Then contextData = args(0)
            End Sub

            Public Overrides Function Final(ByVal contextData As Object) As Object
                Return contextData
            End Function

        End Class

        Friend Sub Register()
            If Not _registered Then SqliteFunction.RegisterFunction(GetType(JetFirst))
            _registered = True
        End Sub

        Friend Function DateText(ByVal value As Date) As String
            Return value.ToString(DateForms(If(value.TimeOfDay = TimeSpan.Zero, 0, 1)), CultureInfo.InvariantCulture)
        End Function

        Friend Function Translate(ByVal sql As String) As String
            Dim t As New List(Of String)
            ' Jet's last AutoNumber given on this connection
            sql = Regex.Replace(sql, "@@IDENTITY\b", "last_insert_rowid()", RegexOptions.IgnoreCase)
            For Each m As Match In Tokens.Matches(sql)
                t.Add(m.Value)
            Next
            sql = Emit(t, 0, t.Count - 1)
            sql = Regex.Replace(sql, "^\s*DELETE\s+\S+\.\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "^\s*UPDATE\s+(\S+)\s+INNER\s+JOIN\s+(\S+)\s+ON\s+(.+?)\s+SET\s+(.+?);?\s*$", _
                                "UPDATE $1 SET $4 FROM $2 WHERE $3", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Regex.IsMatch(sql, "^\s*UPDATE\b", RegexOptions.IgnoreCase) Then
                ' SQLite takes no table name before a SET target
                sql = Regex.Replace(sql, "(?<=\bSET\s+|,\s*)\[?\w+\]?\.(?=\[?\w+\]?\s*=)", "", RegexOptions.IgnoreCase)
            End If
            Return sql
        End Function

        ''' <summary>Tokens first to last in SQLite's form, with IIf, IsNull and Format rewritten.</summary>
        Private Function Emit(ByVal t As List(Of String), ByVal first As Integer, ByVal last As Integer) As String
            Dim sb As New Text.StringBuilder
            Dim i As Integer = first
            While i <= last
                Dim name As String = t(i).ToUpperInvariant()
                If (name = "IIF" OrElse name = "ISNULL" OrElse name = "FORMAT") AndAlso i < last AndAlso t(i + 1) = "(" Then
                    Dim args As New List(Of String)
                    Dim depth As Integer = 0
                    Dim start As Integer = i + 2
                    Dim j As Integer = i + 1
                    Do
                        If t(j) = "(" Then depth += 1
                        If t(j) = ")" Then depth -= 1
                        If (depth = 1 AndAlso t(j) = ",") OrElse depth = 0 Then
                            args.Add(Emit(t, start, j - 1))
                            start = j + 1
                        End If
                        If depth = 0 Then Exit Do
                        j += 1
                    Loop
                    Select Case name
                        Case "IIF"
                            sb.Append("CASE WHEN " & args(0) & " THEN " & args(1) & If(args.Count > 2, " ELSE " & args(2), "") & " END")
                        Case "ISNULL"
                            ' Gives SQLite's 1 or 0, where Jet's IsNull gives True as -1, so
                            ' arithmetic or comparison on the result differs from Jet.
                            sb.Append("(" & args(0) & " IS NULL)")
                        Case Else
                            ' Only the lowercase yyyy, mm and dd become strftime codes and every
                            ' other letter stays as literal text, unlike Jet's Format, which also
                            ' takes MM, the other date codes and number patterns; a value that is
                            ' no date gives NULL here.
                            Dim pattern As String = args(1).Replace("yyyy", "%Y").Replace("mm", "%m").Replace("dd", "%d")
                            sb.Append("strftime(" & pattern & ", replace(" & args(0) & ", '/', '-'))")
                    End Select
                    i = j + 1
                Else
                    sb.Append(Token(t(i)))
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        Private Function Token(ByVal tok As String) As String
            Select Case tok(0)
                Case """"c
                    Return "'" & tok.Substring(1, tok.Length - 2).Replace("""""", """").Replace("'", "''") & "'"
                Case "#"c
                    Return "'" & DateText(Date.Parse(tok.Trim("#"c), CultureInfo.InvariantCulture)) & "'"
                Case "@"c
                    Return "?"
                Case "&"c
                    ' SQLite's || gives NULL when either side is NULL, where Jet's & treats a NULL
                    ' side as an empty string.
                    Return "||"
                Case "/"c
                    ' Jet divides as floating point, SQLite would divide integers
                    Return "*1.0/"
            End Select
            Return tok
        End Function

        ''' <summary>A parameter value as the data file stores it.</summary>
        Friend Function ToDb(ByVal value As Object, ByVal type As OleDbType) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            If TypeOf value Is Date Then
                Return DateText(If(type = OleDbType.DBDate, CDate(value).Date, CDate(value)))
            End If
            Select Case type
                Case OleDbType.Currency, OleDbType.Decimal, OleDbType.Numeric, OleDbType.Double
                    Return CDbl(value)
                Case OleDbType.Single
                    Return CDbl(CSng(value))
                Case OleDbType.Integer, OleDbType.BigInt, OleDbType.SmallInt, OleDbType.TinyInt, OleDbType.UnsignedTinyInt
                    Return CLng(value)
                Case OleDbType.Boolean
                    ' A true value is stored as 1, where Jet's Yes/No field holds -1.
                    Return If(CBool(value), 1, 0)
                Case OleDbType.VarChar, OleDbType.VarWChar, OleDbType.Char, OleDbType.WChar
                    Return CStr(value)
            End Select
            Return value
        End Function

        ''' <summary>
        ''' The rows of the reader in a table whose columns have Jet's types, by the declared type of
        ''' each column; a computed column holds its values as they come, dates as Date.
        ''' </summary>
        Friend Function Load(ByVal rd As SqliteDataReader) As DataTable
            Dim dt As New DataTable
            For i As Integer = 0 To rd.FieldCount - 1
                Dim type As Type = GetType(Object)
                Select Case rd.GetDataTypeName(i).Split("("c)(0).ToUpperInvariant()
                    Case "DATETIME"
                        type = GetType(Date)
                    Case "CURRENCY"
                        type = GetType(Decimal)
                    Case "LONG", "INTEGER", "COUNTER"
                        type = GetType(Integer)
                    Case "SINGLE"
                        type = GetType(Single)
                    Case "YESNO"
                        type = GetType(Boolean)
                    Case "TEXT", "VARCHAR", "NVARCHAR"
                        type = GetType(String)
                End Select
                dt.Columns.Add(rd.GetName(i), type)
            Next
            While rd.Read()
                Dim values(rd.FieldCount - 1) As Object
                For i As Integer = 0 To rd.FieldCount - 1
                    Dim type As Type = dt.Columns(i).DataType
                    If rd.IsDBNull(i) Then
                        values(i) = DBNull.Value
                    ElseIf type Is GetType(Date) Then
                        values(i) = Date.ParseExact(rd.GetString(i), DateForms, CultureInfo.InvariantCulture, DateTimeStyles.None)
                    ElseIf type Is GetType(Object) Then
                        values(i) = rd.GetValue(i)
                        If TypeOf values(i) Is String AndAlso Regex.IsMatch(CStr(values(i)), "^\d{4}/\d\d/\d\d( \d\d:\d\d:\d\d)?$") Then
                            values(i) = Date.ParseExact(CStr(values(i)), DateForms, CultureInfo.InvariantCulture, DateTimeStyles.None)
                        End If
                    Else
                        values(i) = Convert.ChangeType(rd.GetValue(i), type, CultureInfo.InvariantCulture)
                    End If
                Next
                dt.Rows.Add(values)
            End While
            Return dt
        End Function

    End Module

End Namespace
