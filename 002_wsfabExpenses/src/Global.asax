<%@ Application Inherits="wsfabExpenses.Global" %>
