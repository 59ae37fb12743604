' Stand-in for the accounting program's COM class, which cannot be had here. CreateObject finds it
' by the ProgID that Form1.Run builds for the busyversion in CompInfo.json. It keeps the company's
' data in an SQLite file made from schema.sql and renders nothing: its invoice and report files
' are plain text.
<ProgId("Busy2L21.CFixedInterface")>
Public Class CFixedInterface
    Private connection As SqliteConnection
    Private accessDialect As Boolean

    Public Sub OpenDBForYear(ByVal busyLocation As String, ByVal compLocation As String, ByVal compCode As String, ByVal year As Integer)
        Open(Path.Combine(compLocation, compCode & ".db"), True)
    End Sub

    ' The stand-in's server is a folder that holds the company files.
    Public Sub OpenCSDBForYear(ByVal busyLocation As String, ByVal serverName As String, ByVal userName As String, ByVal password As String, ByVal compCode As String, ByVal year As Integer)
        Open(Path.Combine(serverName, compCode & ".db"), False)
    End Sub

    Private Sub Open(ByVal file As String, ByVal access As Boolean)
        connection = New SqliteConnection("Data Source=" & file & ";FailIfMissing=True")
        connection.Open()
        accessDialect = access
    End Sub

    Public Sub CloseDB()
        connection.Close()
    End Sub

    ' Runs the caller's SQL as given, but for "TOP n", which becomes "LIMIT n", and the access
    ' dialect's "*" wildcard inside a LIKE pattern, which becomes "%".
    Private Function Command(ByVal sql As String) As SqliteCommand
        Dim top = Regex.Match(sql, "\bTOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
        If top.Success Then sql = sql.Remove(top.Index, top.Length) & " LIMIT " & top.Groups(1).Value
        If accessDialect Then sql = Regex.Replace(sql, "\bLike\s+'(?:[^']|'')*'", Function(m) m.Value.Replace("*", "%"), RegexOptions.IgnoreCase)
        Return New SqliteCommand(sql, connection)
    End Function

    Private Shared Function Scalar(ByVal cmd As SqliteCommand) As Object
        Dim value = cmd.ExecuteScalar()
        If IsDBNull(value) Then Return Nothing
        Return value
    End Function

    Public Function GetRecordsetValue(ByVal sql As String, ByVal flag As Boolean) As Object
        Return Scalar(Command(sql))
    End Function

    Public Function GetRecordsetValuesConcatenated(ByVal sql As String, Optional ByVal second As Object = Nothing, Optional ByVal third As Object = Nothing, Optional ByVal rowEnd As String = ";") As String
        Dim text As New System.Text.StringBuilder
        Using reader = Command(sql).ExecuteReader()
            While reader.Read()
                Dim fields(reader.FieldCount - 1) As Object
                reader.GetValues(fields)
                text.Append(String.Join(",", fields)).Append(rowEnd)
            End While
        End Using
        Return text.ToString()
    End Function

    Public Function GetItemClosingBals(ByVal itemCode As Object, ByVal onDate As Date, ByRef closing As Double) As Double
        Dim cmd As New SqliteCommand("SELECT TOTAL(Value1) FROM Tran2 WHERE RecType=2 AND MasterCode1=@code AND Date<=@date", connection)
        cmd.Parameters.AddWithValue("@code", itemCode)
        cmd.Parameters.AddWithValue("@date", onDate.ToString("yyyy-MM-dd"))
        closing = CDbl(cmd.ExecuteScalar())
        Return closing
    End Function

    Public Function MasterCode2Name(ByVal code As Object) As Object
        Dim cmd As New SqliteCommand("SELECT Name FROM Master1 WHERE Code=@code", connection)
        cmd.Parameters.AddWithValue("@code", code)
        Return Scalar(cmd)
    End Function

    Public Function Convert2Date(ByVal day As Object, ByVal month As Object, ByVal year As Object, ByVal fourth As Object) As Date
        Return New Date(CInt(year), CInt(month), CInt(day))
    End Function

    Public Function GetCollectionObj() As Collection
        Return New Collection
    End Function

    ' Stands in for the invoice renderer: a text file that names the voucher.
    Public Sub GeneratePDFForInvoice(ByVal vchCode As Object, ByVal file As String)
        System.IO.File.WriteAllText(file, "Voucher " & CStr(vchCode))
    End Sub

    ' Stands in for the report renderer: the query id, then each of the query's values, a line each.
    Public Sub GetAttachmentPathForEmailQuery(ByVal queryId As String, ByVal values As Collection, ByVal file As String)
        Dim lines As New List(Of String) From {queryId}
        For Each value In values
            lines.Add(CStr(value))
        Next
        System.IO.File.WriteAllLines(file, lines)
    End Sub
End Class
