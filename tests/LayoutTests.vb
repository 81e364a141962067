' The report's layout, from figures that the tests build, without the database.
Public Class LayoutTests
    ''' <summary>
    ''' ReportLayout reads no state of its own but the fixed Figures array, so one instance serves
    ''' every test.
    ''' </summary>
    Private ReadOnly Report As New MonthlySummaryReport.stReports

    ''' <summary>Lays out figures given as ZoneID, ZoneName, Period, Sales, Customers, Bills.</summary>
    Private Function Layout(month As Integer, year As Integer, ParamArray figures()() As Object) As List(Of String)
        Dim dtActionForProduct As New DataTable
        ' Columns added by name alone are String columns, so each figure is stored as its text,
        ' and ReportLayout has to convert ZoneID, Period and the figures itself.
        For Each name As String In {"ZoneID", "ZoneName", "Period", "Sales", "Customers", "Bills"}
            dtActionForProduct.Columns.Add(name)
        Next
        For Each values In figures
            dtActionForProduct.Rows.Add(values)
        Next
        Dim dtProduct As New DataTable
        Report.ReportLayout(dtActionForProduct, dtProduct, month, year)
        ' Empty cells join as nothing, so runs of "|" mark the blank columns of heading, title and
        ' total rows.
        Dim rows = dtProduct.Rows.Cast(Of DataRow).Select(Function(dr) String.Join("|", dr.ItemArray)).ToList()
        ' The column names go first, so rows(1) is the report's heading row.
        rows.Insert(0, String.Join("|", dtProduct.Columns.Cast(Of DataColumn).Select(Function(dc) dc.ColumnName)))
        Return rows
    End Function

    <Fact>
    Public Sub FebruaryOfALeapYearHasTwentyNineDayColumns()
        Dim rows = Layout(2, 2028)
        Assert.Equal("Ordering|GroupID|GroupName|PropertyID|Date|" & String.Join("|", Enumerable.Range(1, 29)) & "|Total Month|ZoneID|ZoneName|DataGroup|SubGroupID", rows(0))
        ' The 29 days and the total are blank in the heading row, which is 30 empty cells, and the
        ' four trailing columns are blank too.
        Assert.Equal("1|0||3|February 2028|" & Periods(30, "") & "||||", rows(1))
    End Sub

    <Fact>
    Public Sub ZoneRowsInZoneOrderAndTheirTotals()
        ' Zone 5 comes before zone 2 here, but zone 2 must come out first, with SubGroupID 1,
        ' because zones are sorted by ZoneID.
        Dim rows = Layout(0, 2027, {5, "Zone E", 3, 10.5, 1200, 1}, {2, "Zone B", 1, 1000, 3, 2}, {2, "Zone B", 3, 0.25, 1, 1})
        ' 14 rows: the column names, the heading row, and three figures of four rows each (title,
        ' two zones, total).
        Assert.Equal(14, rows.Count)
        Assert.Equal("1|0||3|2027|" & Periods(13, "") & "||||", rows(1))
        Assert.Equal("2|1|Sales|1|Sales|" & Periods(13, "") & "|||Sales|", rows(2))
        Assert.Equal("3|1|Sales|0|Zone B|" & Periods(12, "0.00", 1, "1,000.00", 3, "0.25") & "|1,000.25|2|Zone B|Sales|1", rows(3))
        Assert.Equal("4|1|Sales|0|Zone E|" & Periods(12, "0.00", 3, "10.50") & "|10.50|5|Zone E|Sales|2", rows(4))
        ' Month 3 is 10.50 + 0.25 = 10.75, so the year is 1,000.00 + 10.75 = 1,010.75. The total
        ' row leaves ZoneID, ZoneName and SubGroupID blank.
        Assert.Equal("5|2|Total Sales|2|Total Sales|" & Periods(12, "0.00", 1, "1,000.00", 3, "10.75") & "|1,010.75|||Sales|", rows(5))
        ' Ordering 8 follows the Customers title (6) and Zone B (7). Counts use "#,##0", so 1200
        ' shows as "1,200".
        Assert.Equal("8|3|Customers|0|Zone E|" & Periods(12, "0", 3, "1,200") & "|1,200|5|Zone E|Customers|2", rows(8))
        Assert.Equal("13|6|Total Bills|2|Total Bills|" & Periods(12, "0", 1, "2", 3, "2") & "|4|||Bills|", rows(13))
    End Sub

    <Fact>
    Public Sub NoFiguresGiveNoZoneRowsAndZeroTotals()
        Dim rows = Layout(11, 2026)
        ' Each row is cut to GroupID, PropertyID and label. Skip(1) drops Ordering and the index
        ' test drops GroupName.
        Assert.Equal({"0|3|November 2026", "1|1|Sales", "2|2|Total Sales", "3|1|Customers", "4|2|Total Customers", "5|1|Bills", "6|2|Total Bills"},
                     rows.Skip(1).Select(Function(r) String.Join("|", r.Split("|"c).Skip(1).Take(4).Where(Function(cell, i) i <> 1))))
        Assert.Equal("3|2|Total Sales|2|Total Sales|" & Periods(30, "0.00") & "|0.00|||Sales|", rows(3))
        Assert.Equal("7|6|Total Bills|2|Total Bills|" & Periods(30, "0") & "|0|||Bills|", rows(7))
    End Sub
End Class
