<%@ Control Language="C#" Inherits="AlreRen.ixvadorMenuDN2.ixvadorMenuControl" %>
