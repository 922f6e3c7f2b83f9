<%@ Application Inherits="dorvoTor.Global" %>
