<%@ WebService Language="C#" Class="VelveRex.wsCheckContact" %>
