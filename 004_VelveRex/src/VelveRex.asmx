<%@ WebService Language="C#" Class="VelveRex.wsUtils" %>
