<%@ WebService Language="C#" Class="BelroLorWebServices.SystemService" %>
