<%@ Page Language="C#" Inherits="VelveRex.AttachmentMgr" %>
<html>
<head><title>Add Attachment</title>
<script type="text/javascript">
var intAttachmentMode = <%# intAttachmentMode %>;
function CmdDone() { if (window.opener && window.opener.document.getElementById('AttachmentsFrame')) window.opener.document.getElementById('AttachmentsFrame').src =
  'attachments.aspx?UpdateGuid=<%# UpdateGUID %>&CorrespondenceID=<%# CorrespondenceID %>&pagemode=2'; window.close(); }
</script>
</head>
<body>
<form id="Form1" runat="server" enctype="multipart/form-data">
<input type="hidden" id="hdnCorrespondenceID" runat="server" />
<input type="hidden" id="hdnUpdateGuid" runat="server" />
<p>File <input type="file" id="txtFilename" runat="server" /></p>
<p><input type="checkbox" id="chkTrimRef" runat="server" /> File reference <input type="text" id="txtTrimRef" runat="server" /></p>
<p><input type="submit" value="Attach" /> <input type="button" value="Done" onclick="CmdDone();" /></p>
<iframe src="attachments.aspx?UpdateGuid=<%# UpdateGUID %>&CorrespondenceID=<%# CorrespondenceID %>" width="100%" height="200" frameborder="0"></iframe>
</form>
</body>
</html>
