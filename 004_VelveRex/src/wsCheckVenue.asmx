<%@ WebService Language="C#" Class="VelveRex.wsCheckVenue" %>
