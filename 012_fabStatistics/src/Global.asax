<%@ Application Inherits="fabStatistics.Global" %>
