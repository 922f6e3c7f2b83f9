<%@ WebService Language="c#" Class="fabDetails.wsfabDetails" %>
