<%@ Application Inherits="wsfabPurchaseOrders.Global" %>
