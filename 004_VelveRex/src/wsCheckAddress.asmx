<%@ WebService Language="C#" Class="VelveRex.wsCheckAddress" %>
