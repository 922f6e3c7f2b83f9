<%@ Application Inherits="OrderStatus.Global" %>
