<%@ Page Language="C#" Inherits="VelveRex.attachments" %>
<html>
<head><title>Attachments</title>
<script type="text/javascript">
function CmdDelete(intSeqNum) { document.getElementById('hdnSeqNum').value = intSeqNum; document.forms[0].submit(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hdnCorrespondenceID" runat="server" />
<input type="hidden" id="hdnUpdateGuid" runat="server" />
<input type="hidden" id="hdnSeqNum" runat="server" />
<input type="hidden" id="hdnPageMode" runat="server" />
<asp:DataGrid ID="dgAttachments" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckAttachment">
<Columns>
<asp:TemplateColumn HeaderText="File"><ItemTemplate><a id="hypAttach" runat="server" target="_blank" innertext='<%# Eval("FileName") %>'></a></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="FileSize" HeaderText="Size" />
<asp:TemplateColumn HeaderText="Added"><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><a href="javascript:CmdDelete(<%# Eval("SeqNum") %>);">Delete</a></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Literal ID="ltAttachmentList" runat="server" />
</form>
</body>
</html>
