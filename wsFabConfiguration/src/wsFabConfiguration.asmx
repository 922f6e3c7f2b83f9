<%@ WebService Language="vb" Class="wsFabConfiguration.wsFabConfiguration" %>
