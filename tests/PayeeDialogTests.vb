' One test a job of the payee dialog, then the rules that the jobs rest on; all through the running site.
Public Class PayeeDialogTests
    ''' <summary>
    ''' Every test here opens the dialog with these values, and the signed-in year of Site.Year is
    ''' the same 2099. ConfirmStoresTheCheckedRowsAsPaymentRows expects acmYear, acmNo, acpPayYear
    ''' and acpPayNo to come back unchanged in the stored rows.
    ''' </summary>
    Const Query As String = "acmYear=2099&acmNo=7&acpPayYear=2099&acpPayNo=5"
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own Site and cookie jar, and
    ''' starts signed out.
    ''' </summary>
    ReadOnly site As New Site

    Private Shared Function CheckBoxes(page As String) As String()
        ' Each grid row posts its box as GridView1$<row>$CBdgSelect, and the matches come in page
        ' order, so boxes(0) is the first listed row.
        Return Regex.Matches(page, "name=""(GridView1\$\w+\$CBdgSelect)""").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Function Confirm(query As String, page As String, ParamArray checks As String()) As String
        ' Only a checked box posts a value, so the checks name exactly the rows to take, and btnOK
        ' tells the page which button was pressed.
        Return site.Post("FrmActPayeePay.aspx?" & query, page, New Dictionary(Of String, String) From {{"btnOK", "確定"}}, checks)
    End Function

    <Fact>
    Sub OpensOnlyForASignedInSession()
        ' The cookie jar is still empty here, so the page answers with the sign-in message and not
        ' with the form.
        Assert.Contains("請重新登入", site.Get("FrmActPayeePay.aspx?" & Query))
        site.Get("Default.aspx?year=" & Site.Year)
        Dim page = site.Get("FrmActPayeePay.aspx?" & Query)
        Assert.Contains("name=""ctl_AceWordNum""", page)
        Assert.Contains("value=""查詢""", page)
        Assert.Contains("value=""確定""", page)
        ' The no-cache meta tags are added only once the page is past the session check.
        Assert.Contains("<meta http-equiv=""Pragma"" content=""no-cache""", page)
    End Sub

    <Fact>
    Sub ListsTheBatchGroupedAndSummed()
        Dim batch = Site.NewBatch()
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 1234.5D)
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 1000D, returned:="0")
        Site.AddPayee(batch, Site.Year, "105", "會計室", "30101X", "11000", 500D)
        Site.AddPayee(batch, Site.Year, "106", "教務處", "30101X", "11000", 700.25D)
        ' Left out: returned, not audited, another fee kind, another batch, another year.
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 1D, returned:="1")
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 2D, audited:="0")
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 4D, kind:="1")
        Site.AddPayee(Site.NewBatch(), Site.Year, "101", "總務處", "20101A", "21010", 8D)
        Site.AddPayee(batch, Site.Year - 1, "101", "總務處", "20101A", "21010", 16D)

        ' List signs in, then posts the batch number with the 查詢 button.
        Dim rows = Site.Rows(site.List(Query, batch), "GridView1")

        Assert.Equal(2, rows.Count)
        ' The two 21010 rows for 20101A add up: 1234.5 + 1000 = 2234.5. A returned value of "0"
        ' still counts, and the sum is shown with a thousands separator.
        Assert.Equal({"", "0", "101 總務處", "20101A 計畫20101A", "21010 用途21010", "2,234.5"}, rows(0))
        ' The 30101X/11000 rows from two departments merge into one row: 500 + 700.25 = 1200.25.
        Assert.Equal({"", "0", "102 人事室", "30101X 計畫30101X", "11000 用途11000", "1,200.25"}, rows(1))
    End Sub

    <Fact>
    Sub ListOfAnUnknownBatchShowsTheHeaderOnly()
        Dim page = site.List(Query, Site.NewBatch())
        Assert.Contains(">應付金額</th>", page)
        ' Rows skips the header row, so an empty list means that only the header was rendered.
        Assert.Empty(Site.Rows(page, "GridView1"))
    End Sub

    <Fact>
    Sub ListOfABlankBatchAsksForOne()
        Dim page = site.List(Query, "   ")
        ' The alert text is built with JavaScriptStringEncode, so it reaches the page as a plain
        ' single-quoted script string.
        Assert.Contains("alert('批號不可為空白。')", page)
        Assert.DoesNotContain("id=""GridView1""", page)
    End Sub

    <Fact>
    Sub ConfirmStoresTheCheckedRowsAsPaymentRows()
        Dim batch = Site.NewBatch()
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 1234567.5D)
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101B", "21020", 10D)
        Site.AddPayee(batch, Site.Year, "103", "教務處", "20101C", "21030", 20D)
        ' The "k" prefix plus the fresh batch gives a storage key that no other run shares, and
        ' type=1 selects a plain payment.
        Dim withKey = "sessionID=k" & batch & "&type=1&" & Query
        Dim page = site.List(withKey, batch)
        Dim boxes = CheckBoxes(page)

        ' The first and third rows are checked and the second is left out, so the stored numbering
        ' has to skip the unchecked row.
        Dim answer = Confirm(withKey, page, boxes(0), boxes(2))

        ' The page closes through script, after fnGetInfo runs, with no message shown.
        Assert.Contains("fnGetInfo();window.close();", answer)
        Dim rows = site.Stored("k" & batch)
        Assert.Equal(2, rows.Count)
        ' acvNo and acvSubNo number the checked rows from 1 in grid order, not by their position
        ' in the full list.
        Assert.Equal({"1", "2"}, rows.Select(Function(r) r("acvNo")))
        Assert.Equal({"1", "2"}, rows.Select(Function(r) r("acvSubNo")))
        Assert.Equal({"20101A", "20101C"}, rows.Select(Function(r) r("acvPlanCode")))
        ' The stored money is the plain number 1234567.5, without the separators the grid shows; a
        ' plain payment keeps acvOutlayYear at 0.
        Assert.Equal({"21010", "0", "101", "1234567.5"}, {rows(0)("acvOutlayCode"), rows(0)("acvOutlayYear"), rows(0)("acvBgtDepCode"), rows(0)("acvMoney")})
        Assert.Equal({"2099", "7", "2099", "5", batch, "0"}, {rows(1)("acmYear"), rows(1)("acmNo"), rows(1)("acpPayYear"), rows(1)("acpPayNo"), rows(1)("acpGroupNo"), rows(1)("acmNo1")})
    End Sub

    <Fact>
    Sub ConfirmWithoutSessionIDStoresUnderANewKeyThatIsHandedOn()
        Dim batch = Site.NewBatch()
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 10D)
        Dim page = site.List(Query, batch)

        ' All the boxes are checked, and no sessionID is given in the query.
        Dim answer = Confirm(Query, page, CheckBoxes(page))

        ' The new key comes back in the hidden field ctl_SessionID, so that a later post can store
        ' more rows under it.
        Dim key = Regex.Match(answer, "name=""ctl_SessionID"" id=""ctl_SessionID"" type=""hidden"" value=""([^""]+)""").Groups(1).Value
        Assert.True(Guid.TryParse(key, Nothing))
        Assert.Equal("20101A", site.Stored(key).Single()("acvPlanCode"))
    End Sub

    <Fact>
    Sub ConfirmOfATransferTakesTheFirstVisaRowWithMoneyLeft()
        Dim batch = Site.NewBatch()
        ' A random acmNo keeps visa rows from earlier runs out of this test's match.
        Dim acmNo = New Random().Next(100000, 999999)
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101A", "21010", 10D)
        Site.AddPayee(batch, Site.Year, "101", "總務處", "20101B", "21020", 20D)
        ' The visa rows share outlay 21010 and plan 20101A with the first payee only, so the
        ' second payee (20101B/21020) finds none.
        Dim visa = "INSERT INTO dbo.ActVisa (""acmYear"", ""acmNo"", ""acvNo"", ""acmNo1"", ""acvNo1"", ""acmNo2"", ""acvNo2"", ""acvPlanCode"", ""acvOutlayCode"", ""acvKind"", ""VisaMoneyLeft"")" _
            & " VALUES (2099, $1, $2, $3, $4, $5, $6, $7, '21010', '3', $8)"
        ' In acvNo order: no money left, another acmNo1, the one to take, a later one.
        Site.Sql(visa, acmNo, 4, 31, 42, 43, 44, "20101A", 5D)
        ' The rows are inserted out of acvNo order; the visa lookup sorts by acvNo, so the order
        ' given in the comment above still holds.
        Site.Sql(visa, acmNo, 1, 31, 12, 13, 14, "20101A", 0D)
        Site.Sql(visa, acmNo, 2, 21, 22, 23, 24, "20101A", 5D)
        Site.Sql(visa, acmNo, 3, 31, 32, 33, 34, "20101A", 5D)
        Dim transfer = "sessionID=k" & batch & "&type=2&acmYear=2099&acmNo=" & acmNo & "&acmNo1=31"
        Dim page = site.List(transfer, batch)

        Confirm(transfer, page, CheckBoxes(page))

        Dim rows = site.Stored("k" & batch)
        ' The acvNo 3 row is taken because acvNo 1 has 0 left and acvNo 2 has acmNo1 21, not the
        ' 31 asked for. Its links are copied and acvSubNo is 1.
        Assert.Equal({"3", "31", "32", "33", "34", "1"}, {"acvNo", "acmNo1", "acvNo1", "acmNo2", "acvNo2", "acvSubNo"}.Select(Function(c) rows(0)(c)))
        ' With no matching visa row, the second payee keeps zero links, and its acvNo is simply
        ' its position, 2.
        Assert.Equal({"2", "0", "0", "0", "0", "2"}, {"acvNo", "acmNo1", "acvNo1", "acmNo2", "acvNo2", "acvSubNo"}.Select(Function(c) rows(1)(c)))
    End Sub
End Class
