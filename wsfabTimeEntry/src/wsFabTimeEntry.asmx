<%@ WebService Language="vb" Class="wsfabTimeEntry.wsFabTimeEntry" %>
