<%@ Application Inherits="fabDetails.Global" %>
