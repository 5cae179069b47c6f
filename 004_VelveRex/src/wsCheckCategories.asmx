<%@ WebService Language="C#" Class="VelveRex.wsCheckCategories" %>
