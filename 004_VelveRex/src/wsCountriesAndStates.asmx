<%@ WebService Language="C#" Class="VelveRex.wsCountriesAndStates" %>
