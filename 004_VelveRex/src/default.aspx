<%@ Page Language="C#" Inherits="VelveRex._default" %>
<html>
<head><title>VelveRex</title>
<script type="text/javascript">
function init() {
    setTimeout(function () {
        if (<%# intFullscreen %> == 1) window.open('main.aspx', 'VelveRex', 'fullscreen=yes,scrollbars=yes');
        else location.replace('main.aspx');
    }, <%# intSplashDuration %> * 1000);
}
</script>
</head>
<body onload="init();">
<form id="Form1" runat="server">
<iframe src="splash.aspx" width="420" height="240" frameborder="0"></iframe>
<p><a href="main.aspx">Open VelveRex</a></p>
</form>
</body>
</html>
