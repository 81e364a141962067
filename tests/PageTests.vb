' The page as a browser uses it, through the site that start.sh serves on 127.0.0.1:8080.
Public Class SiteData
    ''' <summary>
    ''' Any four years in a row include a leap year, and these four are the ones the year list
    ''' offers.
    ''' </summary>
    Public Shared ReadOnly LeapYear As Integer = Enumerable.Range(Now.Year - 1, 4).First(AddressOf Date.IsLeapYear)
    Public Const Connection As String = "Driver={MariaDB Unicode};Server=localhost;Database=pos;Uid=pos;Pwd=pos;"

    ''' <summary>Puts the tests' own shops, zones and bills in the database, in place of any from an
    ''' earlier run. Shop 901 is the one reported on; 902's bill and 901's bill of the year before
    ''' must not count.</summary>
    Public Sub New()
        Using objCnn As New OdbcConnection(Connection)
            objCnn.Open()
            ' Clearing first lets the fixture run again on the same database and find only its own
            ' rows.
            Execute(objCnn, "DELETE FROM OrderTransaction WHERE ShopID IN (?, ?)", 901, 902)
            Execute(objCnn, "DELETE FROM ShopZone WHERE ZoneID IN (?, ?)", 901, 902)
            Execute(objCnn, "DELETE FROM ProductLevel WHERE ProductLevelID IN (?, ?, ?)", 901, 902, 903)
            ' Each array fills the four placeholders in order. Shop 903 is marked Deleted, and the
            ' shop list must leave it out.
            For Each shop In {({901, "S1", "สาขาหนึ่ง", 0}), ({902, "S2", "Shop Two", 0}), ({903, "S3", "Closed", 1})}
                Execute(objCnn, "INSERT INTO ProductLevel (ProductLevelID, ProductLevelCode, ProductLevelName, IsShop, Deleted) VALUES (?, ?, ?, 1, ?)", shop)
            Next
            ' A zone name outside ASCII checks that the text comes through query, grid and HTML
            ' decoding unchanged.
            Execute(objCnn, "INSERT INTO ShopZone (ZoneID, ZoneName) VALUES (?, ?), (?, ?)", 901, "โซนเอ", 902, "Zone B")
            ' Each bill is ShopID, ZoneID, date after the year, NoCustomer and TotalPrice.
            ' February 29 exists only in the leap year.
            For Each bill In {({901, 901, "-02-03", 2, 100.5}), ({901, 901, "-02-03", 3, 200}), ({901, 901, "-02-29", 4, 1000}),
                              ({901, 902, "-02-03", 1, 50.25}), ({901, 902, "-03-10", 2, 70}), ({902, 901, "-02-03", 9, 999})}
                bill(2) = LeapYear & bill(2)
                Execute(objCnn, "INSERT INTO OrderTransaction (ShopID, ZoneID, SaleDate, NoCustomer, TotalPrice) VALUES (?, ?, ?, ?, ?)", bill)
            Next
            ' This bill is dated the year before, so it must not reach any report.
            Execute(objCnn, "INSERT INTO OrderTransaction (ShopID, ZoneID, SaleDate, NoCustomer, TotalPrice) VALUES (?, ?, ?, ?, ?)", 901, 901, (LeapYear - 1) & "-02-03", 5, 5)
        End Using
    End Sub

    ''' <summary>
    ''' ODBC placeholders are positional: values bind in the order they are added, whatever name
    ''' they are given.
    ''' </summary>
    Public Shared Sub Execute(objCnn As OdbcConnection, qstr As String, ParamArray values() As Object)
        Dim cmd As New OdbcCommand(qstr, objCnn)
        For Each value In values
            cmd.Parameters.AddWithValue("?", value)
        Next
        cmd.ExecuteNonQuery()
    End Sub
End Class

Public Class PageTests
    Implements IClassFixture(Of SiteData)

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test fetches the page afresh. Post sends
    ''' back that fetch's hidden fields.
    ''' </summary>
    Private ReadOnly Client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/MonthlySummaryReportInfo.aspx")}
    Private ReadOnly Page As String = Client.GetStringAsync("").Result
    Private ReadOnly LeapYear As Integer = SiteData.LeapYear

    ''' <summary>Posts the form back as a browser does: every hidden input, the lists' values and the
    ''' pressed button's name.</summary>
    Private Function Post(month As Integer, button As String) As HttpResponseMessage
        ' Hidden values are decoded, because the form encoding encodes them again.
        Dim fields = Regex.Matches(Page, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""").Cast(Of Match).
            Select(Function(m) New KeyValuePair(Of String, String)(m.Groups(1).Value, WebUtility.HtmlDecode(m.Groups(2).Value))).ToList()
        fields.Add(New KeyValuePair(Of String, String)("ddlProductLevel", "901"))
        fields.Add(New KeyValuePair(Of String, String)("ddlMonth", month))
        fields.Add(New KeyValuePair(Of String, String)("ddlYear", LeapYear))
        ' The page sees which button was pressed by the button's name appearing in the form.
        fields.Add(New KeyValuePair(Of String, String)(button, "x"))
        Return Client.PostAsync("", New FormUrlEncodedContent(fields)).Result
    End Function

    ''' <summary>The grid's rows, each as its cells' texts joined by "|".</summary>
    Private Shared Function GridRows(html As String) As List(Of String)
        ' Singleline lets the lazy match cross line breaks up to the grid's own closing tag.
        Dim table As String = Regex.Match(html, "<table id=""RadGridResult"">(.*?)</table>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Matches(table, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).
            Select(Function(tr) String.Join("|", Regex.Matches(tr.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>").Cast(Of Match).Select(Function(td) WebUtility.HtmlDecode(td.Groups(1).Value)))).ToList()
    End Function

    ''' <summary>The options of a list, each as "value:text", the selected one marked with "*".</summary>
    Private Function Options(list As String) As List(Of String)
        Dim html As String = Regex.Match(Page, "<select name=""" & list & """.*?</select>", RegexOptions.Singleline).Value
        ' The pattern expects a selected attribute to come before value.
        Return Regex.Matches(html, "<option( selected=""selected"")? value=""([^""]*)"">([^<]*)</option>").Cast(Of Match).
            Select(Function(m) If(m.Groups(1).Success, "*", "") & m.Groups(2).Value & ":" & m.Groups(3).Value).ToList()
    End Function

    ''' <summary>The rows of February of the leap year for shop 901, with the heading before them.</summary>
    Private ReadOnly February As String() = {
        "February " & LeapYear, "Sales",
        "โซนเอ|" & Periods(29, "0.00", 3, "300.50", 29, "1,000.00") & "|1,300.50",
        "Zone B|" & Periods(29, "0.00", 3, "50.25") & "|50.25",
        "Total Sales|" & Periods(29, "0.00", 3, "350.75", 29, "1,000.00") & "|1,350.75", "Customers",
        "โซนเอ|" & Periods(29, "0", 3, "5", 29, "4") & "|9",
        "Zone B|" & Periods(29, "0", 3, "1") & "|1",
        "Total Customers|" & Periods(29, "0", 3, "6", 29, "4") & "|10", "Bills",
        "โซนเอ|" & Periods(29, "0", 3, "2", 29, "1") & "|3",
        "Zone B|" & Periods(29, "0", 3, "1") & "|1",
        "Total Bills|" & Periods(29, "0", 3, "3", 29, "1") & "|4"}

    <Fact>
    Public Sub OpensOnTheCurrentMonthWithTheLists()
        Dim shops = Options("ddlProductLevel")
        Assert.Equal("*0:-- เลือกสาขา --", shops(0))
        Assert.Contains("901:S1:สาขาหนึ่ง", shops)
        Assert.Contains("902:S2:Shop Two", shops)
        ' Shop 903 is flagged Deleted, so it must not be offered.
        Assert.DoesNotContain("903:S3:Closed", shops)
        Dim months = {"มกราคม", "กุมพาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฏาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}.
            Select(Function(name, i) If(i + 1 = Now.Month, "*", "") & (i + 1) & ":" & name).Append("0:Over All")
        Assert.Equal(months, Options("ddlMonth"))
        Assert.Equal(Enumerable.Range(Now.Year - 1, 4).Select(Function(y) If(y = Now.Year, "*", "") & y & ":" & y), Options("ddlYear"))
        ' Row 0 holds the column names, and row 1 is the heading of the current month.
        Assert.Equal(Now.ToString("MMMM yyyy", Globalization.CultureInfo.InvariantCulture), GridRows(Page)(1))
    End Sub

    <Fact>
    Public Sub EachRequestClosesItsConnection()
        Using objCnn As New OdbcConnection(SiteData.Connection)
            objCnn.Open()
            ' This count includes the test's own connection, both before and after each request.
            Dim cmd As New OdbcCommand("SELECT COUNT(*) FROM information_schema.PROCESSLIST WHERE USER='pos'", objCnn)
            For i As Integer = 1 To 5
                Dim before As Long = cmd.ExecuteScalar()
                Client.GetStringAsync("").Wait()
                ' A request that left its connection open would push the count above the earlier
                ' one.
                Assert.InRange(CLng(cmd.ExecuteScalar()), 0L, before)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OpeningShowsTheDatabaseError()
        Using objCnn As New OdbcConnection(SiteData.Connection)
            objCnn.Open()
            ' With the table renamed, loading the shop list fails, and the page must report the
            ' database's message.
            SiteData.Execute(objCnn, "RENAME TABLE ProductLevel TO ProductLevelAway")
            Try
                Dim response = Client.GetAsync("").Result
                Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
                ' The message appears with its quotes encoded as &#39;.
                Assert.Contains("Table &#39;pos.ProductLevel&#39; doesn&#39;t exist", response.Content.ReadAsStringAsync().Result)
            Finally
                ' The table is renamed back even when an assertion fails, so the other tests still
                ' find it.
                SiteData.Execute(objCnn, "RENAME TABLE ProductLevelAway TO ProductLevel")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ViewShowsTheChosenMonth()
        Dim html As String = Post(2, "ViewReport").Content.ReadAsStringAsync().Result
        Dim rows = GridRows(html)
        Assert.Equal("Date|" & String.Join("|", Enumerable.Range(1, 29)) & "|Total Month", rows(0))
        ' On day 3, zone 901 has 100.50 + 200 = 300.50 with 2 + 3 = 5 customers over 2 bills. Shop
        ' 902's bill and the earlier year's bill are left out.
        Assert.Equal(February, rows.Skip(1))
        ' The title row's colspan is three more than the number of periods: 32 for 29 days, 15 for
        ' 12 months.
        Assert.Matches("<td[^>]* colspan=""32""[^>]*>Customers</td>", html)
    End Sub

    <Fact>
    Public Sub ViewShowsTheWholeYearForOverAll()
        Dim html As String = Post(0, "ViewReport").Content.ReadAsStringAsync().Result
        Dim rows = GridRows(html)
        Assert.Equal("Month|" & String.Join("|", Enumerable.Range(1, 12)) & "|Total Year", rows(0))
        ' Zone 902 has February 50.25 and March 70.00, which give 120.25. The heading row shows
        ' only the year.
        Assert.Equal({LeapYear.ToString(), "Sales",
                      "โซนเอ|" & Periods(12, "0.00", 2, "1,300.50") & "|1,300.50",
                      "Zone B|" & Periods(12, "0.00", 2, "50.25", 3, "70.00") & "|120.25",
                      "Total Sales|" & Periods(12, "0.00", 2, "1,350.75", 3, "70.00") & "|1,420.75", "Customers"}, rows.Skip(1).Take(6))
        Assert.Matches("<td[^>]* colspan=""15""[^>]*>Bills</td>", html)
    End Sub

    <Fact>
    Public Sub ExportGivesTheGridAloneAsAnExcelFile()
        Dim response = Post(2, "ExportToExcel")
        Dim body As String = response.Content.ReadAsStringAsync().Result
        Assert.Equal("application/vnd.ms-excel", response.Content.Headers.ContentType.MediaType)
        ' The file is named after the grid's ID.
        Assert.Equal("RadGridResult.xls", response.Content.Headers.ContentDisposition.FileName)
        Assert.Equal(February, GridRows(body).Skip(1))
        ' The export holds the grid alone, with no form around it.
        Assert.DoesNotContain("<form", body)
    End Sub
End Class
