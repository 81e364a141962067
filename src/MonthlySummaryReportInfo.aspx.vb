' Serves a web page that shows a shop's summary report in a Telerik RadGrid, either day by day for
' one month or month by month for a whole year, and can export it to Excel. Each request opens an
' ODBC connection in Page_Load, the query helpers share it, and Page_Unload closes it. On the
' first load the shop, month and year lists are filled, the current month and year are selected
' and the grid is bound. After that, ViewReport_Click and the grid's NeedDataSource event rebuild
' the rows through ShowData from whatever the lists currently hold. A month value of 0 switches
' the column, row-styling and cell-merging handlers from the daily layout (Date, Total Month) to
' the yearly one (Month, Total Year).
Imports System.Drawing

Imports System.Collections.Generic

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data.Odbc

Imports Telerik
Imports Telerik.Web
Imports Telerik.Web.UI
Imports Telerik.Web.UI.GridExcelBuilder

Imports POSMySQL.POSControl
Imports POSMySQL.GlobalFunctions

Partial Public Class Reposts_MonthlySummaryReportInfo
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents ddlProductLevel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ViewReport As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ExportToExcel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RadGridResult As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' ShowShop and ShowData both pass this connection to the query helpers. They can only work
    ''' after Page_Load has assigned it for the current request.
    ''' </summary>
    Dim objCnn As New OdbcConnection
    ''' <summary>
    ''' Runs the plain SELECT in ShowShop against objCnn. getCnn only supplies the connection
    ''' itself.
    ''' </summary>
    Private objDB As New CDBUtil
    Private getCnn As New CDBUtil
    ''' <summary>
    ''' Builds the report tables. Only ShowData uses it.
    ''' </summary>
    Private getReport As New MonthlySummaryReport.stReports
    Private DateTimeUtil As New MyDateTime

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Session("StaffID") = 1

            ' A new page object is created for every request, so the connection is obtained on
            ' each load, postbacks included, before any handler uses it, and closed at Page_Unload.
            objCnn = getCnn.EstablishConnection()
            Dim dt As String = DateTimeUtil.CurrentDateTime()

            ' The lists are filled only once. On postbacks they are not rebuilt, so items are not
            ' added twice and the user's selections are not reset to the current month and year.
            If Not Page.IsPostBack Then
                ShowShop()
                ShowMonth()
                ShowYear()

                ' ShowMonth and ShowYear must already have added their items so that these numbers
                ' match existing values. ShowYear's range always contains the current year, and
                ' ShowMonth has values 1 to 12, so the first report is the current month rather
                ' than the whole year.
                ddlMonth.SelectedValue = Now.Month
                ddlYear.SelectedValue = Now.Year


                Dim dtActionForProduct As New DataTable
                Dim dtProduct As New DataTable

                ' ShowData fills the two empty tables. Only dtProduct is bound to the grid.
                ShowData(dtActionForProduct, dtProduct)
                RadGridResult.DataSource = dtProduct
                RadGridResult.DataBind()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Unload comes after rendering, so every handler that uses the connection, PreRender
        ' included, has finished with it by then.
        objCnn.Close()
    End Sub

    Protected Sub RadGridResult_ColumnCreated(ByVal sender As Object, ByVal e As GridColumnCreatedEventArgs) Handles RadGridResult.ColumnCreated
        If ddlMonth.SelectedValue > 0 Then
            e.Column.HeaderStyle.Width = Unit.Pixel(70)
            e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right


            If e.Column.IsBoundToFieldName("Ordering") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(30)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If


            If e.Column.IsBoundToFieldName("Date") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            End If

            If e.Column.IsBoundToFieldName("Total Month") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            End If

            If e.Column.IsBoundToFieldName("GroupID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("GroupName") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("ZoneID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("ZoneName") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If


            If e.Column.IsBoundToFieldName("DataGroup") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("PropertyID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("SubGroupID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

        Else
            e.Column.HeaderStyle.Width = Unit.Pixel(70)
            e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right


            If e.Column.IsBoundToFieldName("Ordering") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(30)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If


            If e.Column.IsBoundToFieldName("Month") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            End If

            If e.Column.IsBoundToFieldName("Total Year") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            End If

            If e.Column.IsBoundToFieldName("GroupID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("GroupName") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("ZoneID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("ZoneName") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If


            If e.Column.IsBoundToFieldName("DataGroup") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("PropertyID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

            If e.Column.IsBoundToFieldName("SubGroupID") Then
                e.Column.HeaderStyle.Width = Unit.Pixel(100)
                e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Right
                e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
                e.Column.Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Colors each data row from two hidden values: GroupID picks a color, and PropertyID marks the
    ''' kind of row. The blocks run one after another, so a later block overwrites what an earlier
    ''' one set on the same row. Header and footer items are skipped by the type check.
    ''' </summary>
    Protected Sub RadGridResult_ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles RadGridResult.ItemDataBound
        If TypeOf e.Item Is GridDataItem Then
            Dim Item As GridDataItem = e.Item

            ' Groups 1, 3 and 5 keep a white row and color only the total cell (light blue, orange
            ' and deep sky blue). Groups 2, 4 and 6 paint the whole row in the same color. The
            ' total cell is Total Year when the month value is 0 and Total Month otherwise, which
            ' matches the column ColumnCreated shows for that layout.
            If Item("GroupID").Text = "1" Then
                e.Item.BackColor = Color.White
                e.Item.ForeColor = Color.Black
                If ddlMonth.SelectedValue = 0 Then
                    Item("Total Year").BackColor = Color.LightBlue
                    Item("Total Year").BorderColor = Color.Black
                    Item("Total Year").ForeColor = Color.Black
                Else
                    Item("Total Month").BackColor = Color.LightBlue
                    Item("Total Month").BorderColor = Color.Black
                    Item("Total Month").ForeColor = Color.Black
                End If
            ElseIf Item("GroupID").Text = "2" Then
                e.Item.BackColor = Color.LightBlue
                e.Item.ForeColor = Color.Black
                If ddlMonth.SelectedValue = 0 Then
                    Item("Total Year").BorderColor = Color.Black
                    Item("Total Year").ForeColor = Color.Black
                Else
                    Item("Total Month").BorderColor = Color.Black
                    Item("Total Month").ForeColor = Color.Black
                End If

            ElseIf Item("GroupID").Text = "3" Then
                e.Item.BackColor = Color.White
                e.Item.ForeColor = Color.Black
                If ddlMonth.SelectedValue = 0 Then
                    Item("Total Year").BackColor = Color.Orange
                    Item("Total Year").BorderColor = Color.Black
                    Item("Total Year").ForeColor = Color.Black
                Else
                    Item("Total Month").BackColor = Color.Orange
                    Item("Total Month").BorderColor = Color.Black
                    Item("Total Month").ForeColor = Color.Black
                End If

            ElseIf Item("GroupID").Text = "4" Then
                e.Item.BackColor = Color.Orange
                e.Item.ForeColor = Color.Black
                If ddlMonth.SelectedValue = 0 Then
                    Item("Total Year").BorderColor = Color.Black
                    Item("Total Year").ForeColor = Color.Black
                Else
                    Item("Total Month").BorderColor = Color.Black
                    Item("Total Month").ForeColor = Color.Black
                End If

            ElseIf Item("GroupID").Text = "5" Then
                e.Item.BackColor = Color.White
                e.Item.ForeColor = Color.Black
                If ddlMonth.SelectedValue = 0 Then
                    Item("Total Year").BackColor = Color.DeepSkyBlue
                    Item("Total Year").BorderColor = Color.Black
                Else
                    Item("Total Month").BackColor = Color.DeepSkyBlue
                    Item("Total Month").BorderColor = Color.Black
                End If

            ElseIf Item("GroupID").Text = "6" Then
                e.Item.BackColor = Color.DeepSkyBlue
                e.Item.ForeColor = Color.Black
                If ddlMonth.SelectedValue = 0 Then
                    Item("Total Year").BorderColor = Color.Black
                Else
                    Item("Total Month").BorderColor = Color.Black
                End If

            End If


            ' A PropertyID of 1 makes the row a heading. The whole row takes its group's color,
            ' with bold size-20 text and a 40-pixel height, replacing the group styling above. For
            ' example, GroupID 3 with PropertyID 1 first gets a white row with an orange total
            ' cell, and then the whole row turns orange and is enlarged.
            If Item("GroupID").Text = "1" And Item("PropertyID").Text = "1" Then
                e.Item.BackColor = Color.LightBlue
                e.Item.ForeColor = Color.Black

                e.Item.Font.Bold = True
                e.Item.Font.Size = 20
                e.Item.Height = 40
            End If
            If Item("GroupID").Text = "2" And Item("PropertyID").Text = "1" Then
                e.Item.BackColor = Color.LightBlue
                e.Item.ForeColor = Color.Black
                e.Item.Font.Bold = True
                e.Item.Font.Size = 20
                e.Item.Height = 40
            End If

            If Item("GroupID").Text = "3" And Item("PropertyID").Text = "1" Then
                e.Item.BackColor = Color.Orange
                e.Item.ForeColor = Color.Black

                e.Item.Font.Bold = True
                e.Item.Font.Size = 20
                e.Item.Height = 40
            End If
            If Item("GroupID").Text = "4" And Item("PropertyID").Text = "1" Then
                e.Item.BackColor = Color.Orange
                e.Item.ForeColor = Color.Black
                e.Item.Font.Bold = True
                e.Item.Font.Size = 20
                e.Item.Height = 40
            End If

            If Item("GroupID").Text = "5" And Item("PropertyID").Text = "1" Then
                e.Item.BackColor = Color.DeepSkyBlue
                e.Item.ForeColor = Color.Black

                e.Item.Font.Bold = True
                e.Item.Font.Size = 20
                e.Item.Height = 40
            End If
            If Item("GroupID").Text = "6" And Item("PropertyID").Text = "1" Then
                e.Item.BackColor = Color.DeepSkyBlue
                e.Item.ForeColor = Color.Black
                e.Item.Font.Bold = True
                e.Item.Font.Size = 20
                e.Item.Height = 40
            End If

            ' PropertyID 2 rows only turn bold. PropertyID 3 rows become gray with white bold
            ' text, and because this block runs last it replaces any group color set earlier.
            If Item("PropertyID").Text = "2" Then
                e.Item.Font.Bold = True
            End If

            If Item("PropertyID").Text = "3" Then
                e.Item.BackColor = Color.Gray
                e.Item.ForeColor = Color.White
                e.Item.Font.Bold = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' RadGrid raises this when it needs rows without an explicit DataBind, for example on paging,
    ''' sorting or the rebind an export causes. It only sets DataSource and leaves the binding to
    ''' the grid, so the data always reflects the lists' current selections.
    ''' </summary>
    Protected Sub RadGridResult_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles RadGridResult.NeedDataSource
        Dim dtActionForProduct As New DataTable
        Dim dtProduct As New DataTable

        ShowData(dtActionForProduct, dtProduct)
        RadGridResult.DataSource = dtProduct
    End Sub

    ''' <summary>
    ''' Rebuilds the report from the current shop, month and year and binds at once. This raises
    ''' ColumnCreated and ItemDataBound again, so a change between monthly and yearly layout is
    ''' styled correctly.
    ''' </summary>
    Protected Sub ViewReport_Click(sender As Object, e As EventArgs) Handles ViewReport.Click
        Dim dtActionForProduct As New DataTable
        Dim dtProduct As New DataTable

        ShowData(dtActionForProduct, dtProduct)
        RadGridResult.DataSource = dtProduct
        RadGridResult.DataBind()
    End Sub

    ''' <summary>
    ''' IgnorePaging makes the grid rebind through NeedDataSource so that every row goes into the
    ''' file, not only the current page. ExportOnlyData leaves out non-data content.
    ''' </summary>
    Protected Sub ExportToExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportToExcel.Click

        RadGridResult.ExportSettings.IgnorePaging = True
        RadGridResult.ExportSettings.ExportOnlyData = True
        RadGridResult.MasterTableView.ExportToExcel()

    End Sub

    ''' <summary>
    ''' Fills the shop list from ProductLevel rows that are not deleted and are marked as shops.
    ''' Each item shows "code:name" and has the ProductLevelID as its value, which ShowData passes
    ''' on as the shop.
    ''' </summary>
    Sub ShowShop()
        Dim qstr As String
        Dim dt As New DataTable

        qstr = "SELECT ProductLevelID,CONCAT(ProductLevelCode,':',ProductLevelName) as ShopName FROM ProductLevel WHERE Deleted=0 And IsShop=1 "
        dt = objDB.List(qstr, objCnn)

        ddlProductLevel.DataTextField = "ShopName"
        ddlProductLevel.DataValueField = "ProductLevelID"
        ddlProductLevel.DataSource = dt
        ddlProductLevel.DataBind()
        ' The prompt with value 0 is added only when there is more than one shop. With exactly one
        ' shop, that shop stays selected, so the first report is for it without a choice. LangID 1
        ' gets the English prompt; 2 and any other value get the Thai one.
        If dt.Rows.Count > 1 Then
            If Session("LangID") = 2 Then
                ddlProductLevel.Items.Insert(0, "-- เลือกสาขา --")
                ddlProductLevel.Items(0).Value = "0"
            ElseIf Session("LangID") = 1 Then
                ddlProductLevel.Items.Insert(0, "-- Select --")
                ddlProductLevel.Items(0).Value = "0"
            Else
                ddlProductLevel.Items.Insert(0, "-- เลือกสาขา --")
                ddlProductLevel.Items(0).Value = "0"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds thirteen items whose values are the months 1 to 12 followed by 0 for the whole year, so
    ''' the yearly option is the last item. Month names are English when LangID is 1 and Thai
    ''' otherwise. The two value arrays are identical, so the language never changes what ShowData
    ''' receives.
    ''' </summary>
    Sub ShowMonth()
        Dim ListMonth() As String = New String(12) {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December", "Over All"}
        Dim ListValue() As Integer = New Integer(12) {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 0}

        Dim ListMonthTH() As String = New String(12) {"มกราคม", "กุมพาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฏาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม", "Over All"}
        Dim ListValueTH() As Integer = New Integer(12) {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 0}


        If Session("LangID") = 2 Then
            For i As Integer = 0 To 12
                ddlMonth.Items.Add(ListMonthTH(i))
                ddlMonth.Items(i).Value = ListValueTH(i)
            Next
        ElseIf Session("LangID") = 1 Then
            For i As Integer = 0 To 12
                ddlMonth.Items.Add(ListMonth(i))
                ddlMonth.Items(i).Value = ListValue(i)
            Next
        Else
            For i As Integer = 0 To 12
                ddlMonth.Items.Add(ListMonthTH(i))
                ddlMonth.Items(i).Value = ListValueTH(i)
            Next
        End If

    End Sub

    ''' <summary>
    ''' DataTable is a reference type, so ByVal still passes the caller's own tables. Callers bind
    ''' dtProduct right after this returns.
    ''' </summary>
    Sub ShowData(ByVal dtActionForProduct As DataTable, ByVal dtProduct As DataTable)
        ' The chosen shop's figures go into dtActionForProduct and the report's rows into dtProduct.
        ' A month value of 0 gives the whole year.
        getReport.MonthlySummary(dtActionForProduct, dtProduct, ddlProductLevel.SelectedValue, ddlMonth.SelectedValue, ddlYear.SelectedValue, objCnn)
    End Sub

    ''' <summary>
    ''' Adds four years, from the year before the current one to two years after it. Each item's
    ''' text and value are the same number, so for a current year Y the items are Y-1, Y, Y+1 and
    ''' Y+2. Page_Load selects Y, which is therefore always present.
    ''' </summary>
    Sub ShowYear()
        For i As Integer = 0 To 3
            ddlYear.Items.Add(Now.Year + i - 1)
            ddlYear.Items(i).Value = Now.Year + i - 1
        Next
    End Sub

    ''' <summary>
    ''' Runs after binding, just before output. It turns rows whose PropertyID is 1 or 3 into single
    ''' bands across the table: leading cells are hidden, the label cell is widened with ColumnSpan,
    ''' and a fixed range of later cells is hidden. Cells are addressed by position, so each row
    ''' must have at least 37 cells in the daily layout and at least 18 in the yearly one, or
    ''' Cells(i) fails.
    ''' </summary>
    Protected Sub RadGridResult_PreRender(sender As Object, e As EventArgs) Handles RadGridResult.PreRender
        If ddlMonth.SelectedValue > 0 Then

            ' Finds the number of days in the chosen month by taking its first day, adding one
            ' month and stepping back one day. For month 2 of a leap year this gives 29; for month
            ' 4 it gives 30.
            Dim daymonth As Integer = New Date(ddlYear.SelectedValue, ddlMonth.SelectedValue, 1).AddMonths(1).AddDays(-1).Day

            Dim dataItem As GridDataItem

            For Each dataItem In RadGridResult.MasterTableView.Items
                If dataItem("PropertyID").Text = "3" Or dataItem("PropertyID").Text = "1" Then
                    dataItem.Cells(0).Visible = False
                    dataItem.Cells(1).Visible = False
                    ' The label span is the day count plus 3: 28 days gives 31, 29 gives 32, 30
                    ' gives 33 and 31 gives 34. The hidden range 5 to 36 stays the same whatever
                    ' the day count.
                    If daymonth <= 28 Then
                        dataItem.Cells(0).Visible = False
                        If ddlMonth.SelectedValue > 0 Then
                            dataItem("Date").ColumnSpan = 31
                        Else
                            dataItem("Month").ColumnSpan = 31
                        End If
                        For i As Integer = 5 To 36
                            dataItem.Cells(i).Visible = False
                        Next
                    ElseIf daymonth <= 29 Then
                        dataItem.Cells(0).Visible = False
                        If ddlMonth.SelectedValue > 0 Then
                            dataItem("Date").ColumnSpan = 32
                        Else
                            dataItem("Month").ColumnSpan = 32
                        End If
                        For i As Integer = 5 To 36
                            dataItem.Cells(i).Visible = False
                        Next
                    ElseIf daymonth <= 30 Then
                        dataItem.Cells(0).Visible = False
                        If ddlMonth.SelectedValue > 0 Then
                            dataItem("Date").ColumnSpan = 33
                        Else
                            dataItem("Month").ColumnSpan = 33
                        End If
                        For i As Integer = 5 To 36
                            dataItem.Cells(i).Visible = False
                        Next
                    ElseIf daymonth <= 31 Then
                        dataItem.Cells(0).Visible = False
                        If ddlMonth.SelectedValue > 0 Then
                            dataItem("Date").ColumnSpan = 34
                        Else
                            dataItem("Month").ColumnSpan = 34
                        End If
                        For i As Integer = 5 To 36
                            dataItem.Cells(i).Visible = False
                        Next
                    End If
                End If
            Next
        Else
            ' Yearly layout, month value 0: no day count is needed. The label cell spans 15
            ' columns and cells 5 to 17 are hidden.
            Dim dataItem As GridDataItem

            For Each dataItem In RadGridResult.MasterTableView.Items
                If dataItem("PropertyID").Text = "3" Or dataItem("PropertyID").Text = "1" Then
                    dataItem.Cells(0).Visible = False
                    If ddlMonth.SelectedValue > 0 Then
                        dataItem("Date").ColumnSpan = 15
                    Else
                        dataItem("Month").ColumnSpan = 15
                    End If
                    For i As Integer = 5 To 17
                        dataItem.Cells(i).Visible = False
                    Next
                End If
            Next
        End If
    End Sub

End Class
