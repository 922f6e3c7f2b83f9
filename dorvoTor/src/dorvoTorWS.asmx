<%@ WebService Language="vb" Class="dorvoTor.wsDorvoTor" %>
