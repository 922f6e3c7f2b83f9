<?xml version="1.0" encoding="utf-8"?>
<!-- The detail rows of an order's spreadsheet (SpreadsheetML), one for each item of UpdatedOrderItems' OrderDetails. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet"
    xmlns:od="http://orders.example/webservices/wsDorvoTor:OrderDetails">
  <xsl:template match="/od:OrderDetails">
    <ss:Table>
      <ss:Row>
        <ss:Cell><ss:Data ss:Type="String">Product</ss:Data></ss:Cell>
        <ss:Cell><ss:Data ss:Type="String">Quantity</ss:Data></ss:Cell>
        <ss:Cell><ss:Data ss:Type="String">Date Required</ss:Data></ss:Cell>
        <ss:Cell><ss:Data ss:Type="String">Cost</ss:Data></ss:Cell>
        <ss:Cell><ss:Data ss:Type="String">Wholesale</ss:Data></ss:Cell>
        <ss:Cell><ss:Data ss:Type="String">Retail</ss:Data></ss:Cell>
      </ss:Row>
      <xsl:for-each select="od:OrderItems">
        <ss:Row>
          <ss:Cell><ss:Data ss:Type="String"><xsl:value-of select="od:ProductName" /></ss:Data></ss:Cell>
          <ss:Cell><ss:Data ss:Type="Number"><xsl:value-of select="od:Quantity" /></ss:Data></ss:Cell>
          <ss:Cell><ss:Data ss:Type="DateTime"><xsl:value-of select="substring(od:DateRequired, 1, 19)" /></ss:Data></ss:Cell>
          <ss:Cell><ss:Data ss:Type="Number"><xsl:value-of select="od:CostPrice" /></ss:Data></ss:Cell>
          <ss:Cell><ss:Data ss:Type="Number"><xsl:value-of select="od:WholesalePrice" /></ss:Data></ss:Cell>
          <ss:Cell><ss:Data ss:Type="Number"><xsl:value-of select="od:RetailPrice" /></ss:Data></ss:Cell>
        </ss:Row>
      </xsl:for-each>
    </ss:Table>
  </xsl:template>
</xsl:stylesheet>
