<%@ WebService Language="vb" Class="wsfabPurchaseOrders.wsFabPurchaseOrder" %>
