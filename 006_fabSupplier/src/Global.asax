<%@ Application Inherits="fabSupplier.Global" %>
