<%@ Page Language="C#" Inherits="VelveRex.Search" %>
<html>
<head><title>Search</title>
<script type="text/javascript" src="categories.js"></script>
<script type="text/javascript">
// A picked primary category fills selCategory2 (categories.js); functions have none (the list is disabled), and
// "{All Categories}" leaves only itself.
function CmdFillCategory2() {
    var f = document.forms[0];
    f.selCategory2.length = 1;
    if (!f.selCategory2.disabled && f.selCategory1.value != '') FillSecondaryCategories(f.selCategory1, f.selCategory2, <%# intParentTypeID %>);
}
// The list page reads the search from a plain form (no view state, so that it loads as a first visit).
function CmdSearch() {
    var f = document.forms[0], s = document.forms['frmSearch'];
    s.hdnKeywords.value = f.txtKeywords.value;
    s.hdnUsing.value = f.radUsing[0].checked ? '0' : '1';
    s.hdnSearchWithin.value = f.selSearchWithin.value;
    s.hdnDateField.value = f.selDateField.value;
    s.hdnSDate.value = f.txtSDate.value;
    s.hdnEDate.value = f.txtEDate.value;
    s.hdnCategory1.value = f.selCategory1.value;
    s.hdnCategory2.value = f.selCategory2.value;
    s.submit();
}
</script>
</head>
<body>
<form id="Form1" runat="server">
<table>
<tr><td>Keywords</td><td><input type="text" id="txtKeywords" runat="server" />
<input type="radio" name="radUsing" value="0" checked="checked" /> Any word <input type="radio" name="radUsing" value="1" /> Exact phrase</td></tr>
<tr><td>Search within</td><td><select id="selSearchWithin" runat="server"></select></td></tr>
<tr><td>Category</td><td><select id="selCategory1" runat="server" onchange="CmdFillCategory2();"></select> <select id="selCategory2" runat="server"></select></td></tr>
<tr><td>Date</td><td><select id="selDateField" runat="server"></select> from <input type="text" id="txtSDate" runat="server" /> to <input type="text" id="txtEDate" runat="server" /></td></tr>
<tr><td></td><td><input type="button" value="Search" onclick="CmdSearch();" /></td></tr>
</table>
</form>
<form id="frmSearch" name="frmSearch" method="post" action="<%# strActionForm %>">
<input type="hidden" name="hdnKeywords" /><input type="hidden" name="hdnUsing" /><input type="hidden" name="hdnSearchWithin" />
<input type="hidden" name="hdnDateField" /><input type="hidden" name="hdnSDate" /><input type="hidden" name="hdnEDate" />
<input type="hidden" name="hdnCategory1" /><input type="hidden" name="hdnCategory2" />
<input type="hidden" name="intParentTypeID" value="<%# intParentTypeID %>" />
</form>
</body>
</html>
