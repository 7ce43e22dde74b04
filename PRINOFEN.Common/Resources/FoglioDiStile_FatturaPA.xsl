<?xml version="1.0" encoding="utf-8"?>
<!-- Plainest working form of the invoice style sheets: supplier, customer, document data, lines and VAT summary
     of an ordinary or simplified electronic invoice as a plain HTML page. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/">
    <html><body>
      <xsl:for-each select="/*/FatturaElettronicaHeader">
        <h2>Cedente/prestatore: <xsl:value-of select="CedentePrestatore/DatiAnagrafici/Anagrafica/Denominazione"/>
          <xsl:value-of select="CedentePrestatore/Denominazione"/></h2>
        <p>Partita IVA: <xsl:value-of select="CedentePrestatore//IdFiscaleIVA/IdPaese"/><xsl:value-of select="CedentePrestatore//IdFiscaleIVA/IdCodice"/></p>
        <h3>Cessionario/committente: <xsl:value-of select="CessionarioCommittente/DatiAnagrafici/Anagrafica/Denominazione"/></h3>
      </xsl:for-each>
      <xsl:for-each select="/*/FatturaElettronicaBody">
        <p>Documento <xsl:value-of select="DatiGenerali/DatiGeneraliDocumento/TipoDocumento"/>
          n. <xsl:value-of select="DatiGenerali/DatiGeneraliDocumento/Numero"/>
          del <xsl:value-of select="DatiGenerali/DatiGeneraliDocumento/Data"/>
          - totale <xsl:value-of select="DatiGenerali/DatiGeneraliDocumento/ImportoTotaleDocumento"/></p>
        <table border="1">
          <tr><th>Descrizione</th><th>Quantità</th><th>Prezzo</th><th>Totale</th><th>IVA</th></tr>
          <xsl:for-each select="DatiBeniServizi/DettaglioLinee">
            <tr><td><xsl:value-of select="Descrizione"/></td><td><xsl:value-of select="Quantita"/></td>
              <td><xsl:value-of select="PrezzoUnitario"/></td><td><xsl:value-of select="PrezzoTotale"/></td>
              <td><xsl:value-of select="AliquotaIVA"/><xsl:value-of select="Natura"/></td></tr>
          </xsl:for-each>
          <xsl:for-each select="DatiBeniServizi[not(DettaglioLinee)]">
            <tr><td><xsl:value-of select="Descrizione"/></td><td/><td/><td><xsl:value-of select="Importo"/></td>
              <td><xsl:value-of select="DatiIVA/Aliquota"/></td></tr>
          </xsl:for-each>
        </table>
        <xsl:for-each select="DatiBeniServizi/DatiRiepilogo">
          <p>Riepilogo IVA <xsl:value-of select="AliquotaIVA"/>%: imponibile <xsl:value-of select="ImponibileImporto"/>, imposta <xsl:value-of select="Imposta"/></p>
        </xsl:for-each>
      </xsl:for-each>
    </body></html>
  </xsl:template>
</xsl:stylesheet>
