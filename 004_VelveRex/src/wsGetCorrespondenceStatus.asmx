<%@ WebService Language="C#" Class="VelveRex.wsGetCorrespondenceStatus" %>
