<%@ Application Language="C#" Inherits="VelveRex.Global" %>
