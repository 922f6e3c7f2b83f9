<%@ WebService Language="vb" Class="wsfabPurchaseOrders.wsFabExpenses" %>
