<%@ WebService Language="vb" Class="wsfabExpenses.wsFabExpenses" %>
