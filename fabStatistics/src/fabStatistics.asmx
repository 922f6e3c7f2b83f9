<%@ WebService Language="c#" Class="fabStatistics.fabStatistics" %>
