<%@ WebService Language="vb" Class="OrderStatus.wsOrderStatus" %>
