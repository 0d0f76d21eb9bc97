<?xml version="1.0" encoding="utf-8"?>
<!-- The ZENNEDEX journal export (KING_JOURNAAL, as ProcessInvoices.Custom_GetXMLFiles reads it) as the
     journal file of King's journal import job (the JOURNAAL file that ExportToKingService.CreateXML
     writes); KingFeedbackViewModel.ProcessZENNEDEXInvoices loads it from the program's resources.
     Each JOURNAALPOST is one purchase invoice: its first row is the creditor's (credit), the other rows
     are ledger rows (debit), each with its VAT (HULPREKENING). The journal code is the file's own
     JP_DAGBOEKCODE, which the program itself does not read. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes"/>

  <xsl:template match="/">
    <JOURNAAL>
      <xsl:for-each select="KING_JOURNAAL/BOEKINGSGANGEN/BOEKINGSGANG/JOURNAALPOSTEN/JOURNAALPOST/JOURNAALREGELS/JOURNAALREGEL">
        <xsl:variable name="Creditor" select="not(preceding-sibling::JOURNAALREGEL)"/>
        <JOURNAALREGEL>
          <JournaalpostNummer><xsl:number count="JOURNAALPOST" level="any"/></JournaalpostNummer>
          <JpDgbCode><xsl:value-of select="../../JP_DAGBOEKCODE"/></JpDgbCode>
          <Boekdatum><xsl:value-of select="../../JP_BOEKDATUM"/></Boekdatum>
          <OmsJournaalPost><xsl:value-of select="../../JP_OMSCHRIJVING"/></OmsJournaalPost>
          <RekeningSoort><xsl:choose><xsl:when test="$Creditor">C</xsl:when><xsl:otherwise>G</xsl:otherwise></xsl:choose></RekeningSoort>
          <JrRksInvoer><xsl:value-of select="JR_REKENINGNUMMER"/></JrRksInvoer>
          <IsCreditBoeking><xsl:value-of select="number($Creditor)"/></IsCreditBoeking>
          <JrValutaBedrag><xsl:value-of select="JR_VALUTABEDRAG"/></JrValutaBedrag>
          <JrBtwCode><xsl:value-of select="HULPREKENING/HULP_BTWCODE"/></JrBtwCode>
          <JrBtwBedrag><xsl:value-of select="HULPREKENING/HULP_VALUTABEDRAG"/></JrBtwBedrag>
          <OmsJournaalRegel><xsl:value-of select="JR_OMSCHRIJVING"/></OmsJournaalRegel>
          <JrReferentie><xsl:value-of select="JR_FACTUURNUMMER"/></JrReferentie>
          <JrFactuurDatum><xsl:value-of select="JR_FACTUURDATUM"/></JrFactuurDatum>
          <JrBetalingsKenmerk><xsl:value-of select="JR_BETALINGSKENMERK"/></JrBetalingsKenmerk>
        </JOURNAALREGEL>
      </xsl:for-each>
    </JOURNAAL>
  </xsl:template>
</xsl:stylesheet>
