<%@ WebService Language="C#" Class="BelroLorWebServices.ReplicationService" %>
