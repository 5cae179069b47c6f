<%@ Page Language="C#" Inherits="VelveRex.DrawGraph" ContentType="image/gif" %>
