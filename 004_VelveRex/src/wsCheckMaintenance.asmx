<%@ WebService Language="C#" Class="VelveRex.wsCheckMaintenance" %>
