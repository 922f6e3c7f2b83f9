<?xml version="1.0" encoding="utf-8"?>
<!-- The header rows of an order's spreadsheet (SpreadsheetML), from CustomerAddressForOrder's CustomerOrderAddress. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet">
  <xsl:template match="/CustomerOrderAddress">
    <ss:Table>
      <xsl:for-each select="CustomerAddress">
        <ss:Row>
          <ss:Cell><ss:Data ss:Type="String">Order</ss:Data></ss:Cell>
          <ss:Cell><ss:Data ss:Type="Number"><xsl:value-of select="OrderID" /></ss:Data></ss:Cell>
        </ss:Row>
        <ss:Row>
          <ss:Cell><ss:Data ss:Type="String">Customer</ss:Data></ss:Cell>
          <ss:Cell><ss:Data ss:Type="String"><xsl:value-of select="CustomerName" /></ss:Data></ss:Cell>
        </ss:Row>
        <ss:Row>
          <ss:Cell><ss:Data ss:Type="String">Address</ss:Data></ss:Cell>
          <xsl:for-each select="AddressLine1 | AddressLine2 | City | State | Zip | Country">
            <ss:Cell><ss:Data ss:Type="String"><xsl:value-of select="." /></ss:Data></ss:Cell>
          </xsl:for-each>
        </ss:Row>
      </xsl:for-each>
    </ss:Table>
  </xsl:template>
</xsl:stylesheet>
