<%@ Application Inherits="RenroRel.Global" %>
