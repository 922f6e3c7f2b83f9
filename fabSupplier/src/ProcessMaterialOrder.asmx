<%@ WebService Language="vb" Class="fabSupplier.ProcessMaterialOrder" %>
