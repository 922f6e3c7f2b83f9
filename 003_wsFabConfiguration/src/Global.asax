<%@ Application Inherits="wsFabConfiguration.Global" %>
