' Drives the running site (start.sh) over HTTP as a browser would, and puts rows into its database.
Imports Npgsql

Public Class Site
    ''' <summary>
    ''' This is the year that List signs in with; rows added for another year drop out of the list.
    ''' </summary>
    Public Const Year As Integer = 2099
    Const Root As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' The cookie container keeps the session cookie from the sign-in, so later requests from this
    ''' Site stay signed in.
    ''' </summary>
    ReadOnly client As New Net.Http.HttpClient(New Net.Http.HttpClientHandler With {.CookieContainer = New CookieContainer})

    Public Shared Function NewBatch() As String
        ' That is "T" plus 12 hex digits of a new GUID, so each batch is unlikely to match rows
        ' left by earlier runs.
        Return "T" & Guid.NewGuid.ToString("N").Substring(0, 12)
    End Function

    Public Shared Sub Sql(text As String, ParamArray values As Object())
        Using conn As New NpgsqlConnection("Host=127.0.0.1;Database=uiotpay;Username=uiotpay;Password=uiotpay")
            conn.Open()
            Using cmd As New NpgsqlCommand(text, conn)
                For Each value In values
                    ' The parameters have no names, so Npgsql binds them in order to $1, $2 and so
                    ' on.
                    cmd.Parameters.Add(New NpgsqlParameter With {.Value = value})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Sub AddPayee(batch As String, year As Integer, dep As String, depName As String, plan As String, outlay As String _
                               , money As Decimal, Optional kind As String = "2", Optional returned As String = Nothing, Optional audited As String = "1")
        ' The values follow the table's column order, with the fifth column fixed at 0. A returned
        ' value of Nothing becomes DBNull, so the column is stored as NULL.
        Sql("INSERT INTO dbo.ActPayeeData VALUES ($1, $2, $3, $4, 0, $5, $6, $7, $8, $9, $10, $11, $12)" _
            , CShort(year), batch, dep, depName, plan, "計畫" & plan, outlay, "用途" & outlay, money, kind, If(returned, DBNull.Value), audited)
    End Sub

    Public Function [Get](url As String) As String
        ' .Result blocks until the page arrives, and GetStringAsync throws on an error status.
        Return client.GetStringAsync(Root & url).Result
    End Function

    ''' <summary>Posts the page's form back with its inputs, the checked boxes and the extra fields.</summary>
    Public Function Post(url As String, page As String, extra As Dictionary(Of String, String), ParamArray checks As String()) As String
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(page, "<input([^>]*)>")
            Dim attributes = Regex.Matches(input.Groups(1).Value, "(\w+)=""([^""]*)""").ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
            ' Hidden fields such as the view state are sent back as they were. Buttons are left
            ' out so that only the button in extra counts as pressed, and checkboxes are left out
            ' so that only the boxes in checks post.
            If attributes.ContainsKey("name") AndAlso attributes("type") <> "submit" AndAlso attributes("type") <> "checkbox" Then
                fields(attributes("name")) = If(attributes.GetValueOrDefault("value"), "")
            End If
        Next
        For Each check In checks
            ' A checked box posts "on", as a browser does.
            fields(check) = "on"
        Next
        For Each pair In extra
            ' Extra fields are applied last, so they override inputs of the same name, such as the
            ' batch text box.
            fields(pair.Key) = pair.Value
        Next
        Return client.PostAsync(Root & url, New Net.Http.FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Signs in, opens the dialog with the query string and lists the batch.</summary>
    Public Function List(query As String, batch As String) As String
        ' Every call signs in again, so List works even on a fresh Site.
        [Get]("Default.aspx?year=" & Year)
        Dim url = "FrmActPayeePay.aspx?" & query
        ' The form is fetched fresh first, so that its view state belongs to this query.
        Return Post(url, [Get](url), New Dictionary(Of String, String) From {{"ctl_AceWordNum", batch}, {"btnList", "查詢"}})
    End Function

    ''' <summary>The grid's rows as the cells' texts (input values, else inner text).</summary>
    Public Shared Function Rows(page As String, tableId As String) As List(Of String())
        ' Singleline lets the match run across lines, and the lazy .*? stops at the first closing
        ' table tag.
        Dim table = Regex.Match(page, "<table[^>]*id=""" & tableId & """.*?</table>", RegexOptions.Singleline).Value
        ' Skip(1) drops the header row. Each input becomes its value and other tags are removed,
        ' so a checkbox without a value gives "", as in the expected rows.
        Return Regex.Matches(table, "<tr>(.*?)</tr>", RegexOptions.Singleline).Skip(1).Select(
            Function(row) Regex.Matches(row.Value, "<td>(.*?)</td>", RegexOptions.Singleline).Select(
                Function(cell) WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(cell.Groups(1).Value, "<input[^>]*value=""([^""]*)""[^>]*>", "$1"), "<[^>]*>", "")).Trim()).ToArray()).ToList()
    End Function

    ''' <summary>The rows that the dialog stored under the key, as the example page shows them, by column name.</summary>
    Public Function Stored(key As String) As List(Of Dictionary(Of String, String))
        ' The example page lists the rows stored under the key in the grid gvResult.
        Dim page = [Get]("Default.aspx?key=" & Uri.EscapeDataString(key))
        Dim names = Regex.Matches(page, "<th scope=""col"">([^<]*)</th>").Select(Function(m) m.Groups(1).Value).ToArray()
        ' Header names are paired with the cells by position, so each stored row reads by column
        ' name.
        Return Rows(page, "gvResult").Select(Function(cells) names.Select(Function(n, i) (n, cells(i))).ToDictionary(Function(c) c.n, Function(c) c.Item2)).ToList()
    End Function
End Class
