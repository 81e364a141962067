Namespace MonthlySummaryReport

    ''' <summary>The Monthly Summary Report of one shop: Sales, Customers and Bills of each zone for
    ''' each day of a month, or for each month of the year when the month is 0.</summary>
    Public Class stReports

        Private ReadOnly Figures() As String = {"Sales", "Customers", "Bills"}

        ''' <summary>Fills dtActionForProduct with the shop's figures for the period, one row for each
        ''' zone and day (or month) with bills, and dtProduct with the report's rows.</summary>
        Public Sub MonthlySummary(ByVal dtActionForProduct As DataTable, ByVal dtProduct As DataTable, ByVal shopID As String, ByVal month As Integer, ByVal year As Integer, ByVal objCnn As OdbcConnection)
            Dim qstr As String = "SELECT z.ZoneID, z.ZoneName, IF(?=0, MONTH(o.SaleDate), DAY(o.SaleDate)) AS Period, " &
                "SUM(o.TotalPrice) AS Sales, SUM(o.NoCustomer) AS Customers, COUNT(*) AS Bills " &
                "FROM OrderTransaction o INNER JOIN ShopZone z ON z.ZoneID=o.ZoneID " &
                "WHERE o.ShopID=? AND YEAR(o.SaleDate)=? AND (?=0 OR MONTH(o.SaleDate)=?) " &
                "GROUP BY z.ZoneID, z.ZoneName, Period ORDER BY z.ZoneID, Period"
            Dim cmd As New OdbcCommand(qstr, objCnn)
            For Each value As Object In {month, shopID, year, month, month}
                cmd.Parameters.AddWithValue("?", value)
            Next
            Dim da As New OdbcDataAdapter(cmd)
            da.Fill(dtActionForProduct)
            ReportLayout(dtActionForProduct, dtProduct, month, year)
        End Sub

        ''' <summary>Lays the figures out as the page shows them: a heading row with the period, then
        ''' for each figure a title row, a row for each zone and a total row. The label is column 4,
        ''' the days or months and the total follow it.</summary>
        Public Sub ReportLayout(ByVal dtActionForProduct As DataTable, ByVal dtProduct As DataTable, ByVal month As Integer, ByVal year As Integer)
            Dim count As Integer = If(month = 0, 12, Date.DaysInMonth(year, month))
            Dim names As New List(Of String) From {"Ordering", "GroupID", "GroupName", "PropertyID", If(month = 0, "Month", "Date")}
            For i As Integer = 1 To count
                names.Add(i.ToString())
            Next
            names.AddRange({If(month = 0, "Total Year", "Total Month"), "ZoneID", "ZoneName", "DataGroup", "SubGroupID"})
            For Each name As String In names
                dtProduct.Columns.Add(name)
            Next

            AddRow(dtProduct, 0, "", 3, If(month = 0, year.ToString(), New Date(year, month, 1).ToString("MMMM yyyy", CultureInfo.InvariantCulture)), "")

            Dim zones = dtActionForProduct.Rows.Cast(Of DataRow).GroupBy(Function(dr) CInt(dr("ZoneID"))).OrderBy(Function(zone) zone.Key).ToList()
            For f As Integer = 0 To 2
                Dim figure As String = Figures(f)
                Dim format As String = If(f = 0, "#,##0.00", "#,##0")
                Dim totals(count - 1) As Decimal
                AddRow(dtProduct, 2 * f + 1, figure, 1, figure, figure)
                Dim subGroupID As Integer = 0
                For Each zone In zones
                    Dim values(count - 1) As Decimal
                    For Each dr As DataRow In zone
                        values(dr("Period") - 1) += CDec(dr(figure))
                        totals(dr("Period") - 1) += CDec(dr(figure))
                    Next
                    subGroupID += 1
                    Dim zoneRow As DataRow = AddRow(dtProduct, 2 * f + 1, figure, 0, zone.First()("ZoneName"), figure)
                    zoneRow("ZoneID") = zone.Key
                    zoneRow("ZoneName") = zoneRow(4)
                    zoneRow("SubGroupID") = subGroupID
                    SetFigures(zoneRow, values, format)
                Next
                SetFigures(AddRow(dtProduct, 2 * f + 2, "Total " & figure, 2, "Total " & figure, figure), totals, format)
            Next
        End Sub

        Private Function AddRow(ByVal dtProduct As DataTable, ByVal groupID As Integer, ByVal groupName As String, ByVal propertyID As Integer, ByVal label As String, ByVal dataGroup As String) As DataRow
            Dim dr As DataRow = dtProduct.NewRow()
            dr("Ordering") = dtProduct.Rows.Count + 1
            dr("GroupID") = groupID
            dr("GroupName") = groupName
            dr("PropertyID") = propertyID
            dr(4) = label
            dr("DataGroup") = dataGroup
            dtProduct.Rows.Add(dr)
            Return dr
        End Function

        ''' <summary>Writes each day's or month's figure after the label, then their sum.</summary>
        Private Sub SetFigures(ByVal dr As DataRow, ByVal values() As Decimal, ByVal format As String)
            For i As Integer = 0 To values.Length - 1
                dr(5 + i) = values(i).ToString(format, CultureInfo.InvariantCulture)
            Next
            dr(5 + values.Length) = values.Sum().ToString(format, CultureInfo.InvariantCulture)
        End Sub

    End Class

End Namespace
