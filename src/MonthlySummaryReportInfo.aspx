<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reposts_MonthlySummaryReportInfo" %>
<%-- C#: Debian has no Visual Basic compiler for markup compiled at run time, and this markup holds no code. --%>
<%@ Register TagPrefix="telerik" Namespace="Telerik.Web.UI" Assembly="Telerik.Web.UI" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Monthly Summary Report</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
        <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
        <p>
            <asp:DropDownList ID="ddlProductLevel" runat="server" />
            <asp:DropDownList ID="ddlMonth" runat="server" />
            <asp:DropDownList ID="ddlYear" runat="server" />
            <asp:Button ID="ViewReport" runat="server" Text="View" />
            <asp:Button ID="ExportToExcel" runat="server" Text="Export to Excel" />
        </p>
        <telerik:RadGrid ID="RadGridResult" runat="server" />
    </form>
</body>
</html>
