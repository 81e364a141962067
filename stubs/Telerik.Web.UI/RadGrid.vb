' Stand-in for Telerik UI for ASP.NET AJAX, which no registry here serves: only the members that
' the Monthly Summary Report page and its markup use, written from those callers.
Namespace Telerik.Web.UI

    ''' <summary>Renders nothing: there is no AJAX here, the buttons post back the whole page.</summary>
    Public Class RadAjaxManager
        Inherits Control
    End Class

    ''' <summary>Renders nothing, as RadAjaxManager.</summary>
    Public Class RadAjaxLoadingPanel
        Inherits Control
    End Class

    Public Class GridExportSettings
        Public Property IgnorePaging As Boolean
        Public Property ExportOnlyData As Boolean
    End Class

    ''' <summary>A column made for one column of the bound DataTable.</summary>
    Public Class GridColumn
        Public ReadOnly Property UniqueName As String
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
        Public Property Visible As Boolean = True

        Public Sub New(name As String)
            UniqueName = name
        End Sub

        Public Function IsBoundToFieldName(name As String) As Boolean
            Return UniqueName = name
        End Function
    End Class

    Public Class GridItem
        Inherits TableRow
    End Class

    ''' <summary>A row of the bound DataTable: one cell for each column of the grid, in its order.</summary>
    Public Class GridDataItem
        Inherits GridItem

        Private ReadOnly Grid As RadGrid

        Public Sub New(owner As RadGrid)
            Grid = owner
        End Sub

        ''' <summary>The cell of the named column; a name that is not a column of the grid throws.</summary>
        Default Public ReadOnly Property Item(columnName As String) As TableCell
            Get
                Return Cells(Grid.Columns.FindIndex(Function(c) c.IsBoundToFieldName(columnName)))
            End Get
        End Property
    End Class

    Public Class GridColumnCreatedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Column As GridColumn

        Public Sub New(created As GridColumn)
            Column = created
        End Sub
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As GridItem

        Public Sub New(bound As GridItem)
            Item = bound
        End Sub
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridTableView
        Private ReadOnly Grid As RadGrid

        ''' <summary>The data items of the last bind.</summary>
        Public ReadOnly Property Items As New List(Of GridDataItem)

        Public Sub New(owner As RadGrid)
            Grid = owner
        End Sub

        ''' <summary>Marks the grid for export: with IgnorePaging it takes its rows again through
        ''' NeedDataSource, and when it renders the response becomes the file alone.</summary>
        Public Sub ExportToExcel()
            Grid.Exporting = True
        End Sub
    End Class

    ''' <summary>A grid bound to a DataTable, rendered as an HTML table.</summary>
    Public Class RadGrid
        Inherits WebControl

        Friend ReadOnly Columns As New List(Of GridColumn)
        Friend Exporting As Boolean
        Private Bound As Boolean

        Public Property DataSource As Object
        Public ReadOnly Property ExportSettings As New GridExportSettings
        Public ReadOnly Property MasterTableView As GridTableView

        Public Event ColumnCreated(sender As Object, e As GridColumnCreatedEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Table)
            MasterTableView = New GridTableView(Me)
        End Sub

        ''' <summary>One column for each column of the DataTable, then one item for each row, each cell
        ''' holding the value as HTML-encoded text.</summary>
        Public Overrides Sub DataBind()
            Dim table As DataTable = DataSource
            Columns.Clear()
            MasterTableView.Items.Clear()
            For Each dc As DataColumn In table.Columns
                Dim column As New GridColumn(dc.ColumnName)
                Columns.Add(column)
                RaiseEvent ColumnCreated(Me, New GridColumnCreatedEventArgs(column))
            Next
            For Each dr As DataRow In table.Rows
                Dim item As New GridDataItem(Me)
                For Each value As Object In dr.ItemArray
                    item.Cells.Add(New TableCell With {.Text = HttpUtility.HtmlEncode(value.ToString())})
                Next
                MasterTableView.Items.Add(item)
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
            Next
            Bound = True
        End Sub

        ''' <summary>A grid that this request has not bound, or one that exports with IgnorePaging,
        ''' takes its rows through NeedDataSource before the PreRender handlers see them.</summary>
        Protected Overrides Sub OnPreRender(e As EventArgs)
            If Not Bound OrElse (Exporting AndAlso ExportSettings.IgnorePaging) Then
                RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
                DataBind()
            End If
            MyBase.OnPreRender(e)
        End Sub

        ''' <summary>On export the response becomes the grid's table alone, in an HTML document that
        ''' Excel opens as a sheet, and ends there.</summary>
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If Not Exporting Then
                MyBase.Render(writer)
                Return
            End If
            Dim response As HttpResponse = Context.Response
            response.Clear()
            response.ContentType = "application/vnd.ms-excel"
            response.AddHeader("Content-Disposition", "attachment; filename=" & ID & ".xls")
            response.Write("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8""></head><body>")
            MyBase.Render(New HtmlTextWriter(response.Output))
            response.Write("</body></html>")
            response.End()
        End Sub

        ''' <summary>A header row of the visible columns, then the items. Cells of hidden columns and
        ''' hidden cells are left out; each cell takes its column's ItemStyle beneath its own.</summary>
        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim header As New TableRow
            For Each column In Columns.Where(Function(c) c.Visible)
                Dim cell As New TableHeaderCell With {.Text = HttpUtility.HtmlEncode(column.UniqueName)}
                cell.ApplyStyle(column.HeaderStyle)
                header.Cells.Add(cell)
            Next
            header.RenderControl(writer)
            For Each item In MasterTableView.Items
                For i As Integer = 0 To Columns.Count - 1
                    item.Cells(i).Visible = item.Cells(i).Visible And Columns(i).Visible
                    item.Cells(i).MergeStyle(Columns(i).ItemStyle)
                Next
                item.RenderControl(writer)
            Next
        End Sub
    End Class

End Namespace
