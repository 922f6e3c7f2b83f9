<%@ WebService Language="vb" Class="RenroRel.RenroRel_Fenvilor" %>
