<%@ WebService Language="C#" Class="VelveRex.report" %>
