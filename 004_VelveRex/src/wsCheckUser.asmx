<%@ WebService Language="C#" Class="VelveRex.wsCheckUser" %>
