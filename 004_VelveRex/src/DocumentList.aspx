<%@ Page Language="C#" Inherits="VelveRex.DocumentList" %>
<html>
<head><title>Documents</title>
<script type="text/javascript">
function CmdDelete(intSeqNum) { document.getElementById('hdnSeqNum').value = intSeqNum; document.forms[0].submit(); }
</script>
</head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="hdnRecordID" runat="server" />
<input type="hidden" id="hdnSeqNum" runat="server" />
<asp:DataGrid ID="dgDocuments" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckDocuments">
<Columns>
<asp:TemplateColumn HeaderText="File"><ItemTemplate><a id="hypAttach" runat="server" target="_blank"><%# Eval("FileName") %></a></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="FileSize" HeaderText="Size" />
<asp:BoundColumn DataField="UploadedBy" HeaderText="Uploaded by" />
<asp:TemplateColumn HeaderText="Added"><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><a href="javascript:CmdDelete(<%# Eval("SeqNum") %>);">Delete</a></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
