<%@ Application Inherits="wsfabTimeEntry.Global" %>
