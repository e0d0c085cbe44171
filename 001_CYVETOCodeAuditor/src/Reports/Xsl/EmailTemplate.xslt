<?xml version="1.0" encoding="utf-8"?>
<!--
	The e-mail's summary: renders what SummaryReport transforms, a Report element holding only the
	run's Summary element. With MakeHtmlHeader "True" it makes a whole HTML page, otherwise only
	the summary's heading and table.
-->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="html" encoding="utf-8" indent="yes" />
	<xsl:param name="MakeHtmlHeader" select="'False'" />

	<xsl:template match="/Report">
		<xsl:choose>
			<xsl:when test="$MakeHtmlHeader = 'True'">
				<html>
					<head>
						<title>CYVETO Code Auditor Report</title>
					</head>
					<body>
						<xsl:apply-templates select="Summary" />
					</body>
				</html>
			</xsl:when>
			<xsl:otherwise>
				<xsl:apply-templates select="Summary" />
			</xsl:otherwise>
		</xsl:choose>
	</xsl:template>

	<xsl:template match="Summary">
		<h2>CYVETO Code Auditor Report</h2>
		<table border="1" cellpadding="3" cellspacing="0">
			<tr><th align="left">Started</th><td><xsl:value-of select="@StartTime" /></td></tr>
			<tr><th align="left">Ended</th><td><xsl:value-of select="@EndTime" /></td></tr>
			<tr><th align="left">Time taken</th><td><xsl:value-of select="@TimeTaken" /></td></tr>
			<tr><th align="left">Files processed</th><td><xsl:value-of select="@FilesProcessed" /> of <xsl:value-of select="@FileCount" /></td></tr>
			<tr><th align="left">Rules executed</th><td><xsl:value-of select="@ExecutedRules" /> of <xsl:value-of select="@RuleCount" /></td></tr>
			<tr><th align="left">Matches</th><td><xsl:value-of select="@ErrorsMatched" /></td></tr>
			<tr><th align="left">Files failed</th><td><xsl:value-of select="@FailedFiles" /></td></tr>
			<tr><th align="left">Rules failed</th><td><xsl:value-of select="@FailedRules" /></td></tr>
		</table>
		<p>The detailed report is attached.</p>
	</xsl:template>
</xsl:stylesheet>
