<%@ WebService Language="C#" Class="VelveRex.wsCheckFunction" %>
