<%@ WebService Language="C#" Class="VelveRex.wsCheckOrganization" %>
