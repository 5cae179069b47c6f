<%@ Page Language="C#" Inherits="VelveRex.secprofile_list" %>
<html>
<head><title>Security Profiles</title>
<script type="text/javascript">
function cmdHighlight(objCell, strID) { if (parent.cmdSelectProfile) parent.cmdSelectProfile(strID); }
</script>
</head>
<body>
<table id="tblProfiles"><%= strClientBlock1 %></table>
</body>
</html>
