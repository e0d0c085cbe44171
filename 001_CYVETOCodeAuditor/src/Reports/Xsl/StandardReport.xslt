<?xml version="1.0" encoding="utf-8"?>
<!--
	The standard report: renders what StandardReport saves (the CodeAuditorDataSet with the job's
	Report rows, its Job, Paths, Rules, RuleExceptions and JobRules, and the Summary element) as
	one HTML page, with the matches grouped by file and by rule. RootPath leads from the page to
	the Reports folder, where the Images are: empty for the saved XML, which lies in Reports, and
	"../" for the page TransformReport makes for Reports/Temp.
-->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="html" encoding="utf-8" indent="yes" doctype-public="-//W3C//DTD HTML 4.01 Transitional//EN" />
	<xsl:param name="RootPath" select="''" />

	<xsl:key name="byFile" match="Report" use="FileName" />
	<xsl:key name="byRule" match="Report" use="RuleName" />

	<xsl:template match="/CodeAuditorDataSet">
		<html>
			<head>
				<title>CYVETO Code Auditor Report - <xsl:value-of select="Job/JobName" /></title>
			</head>
			<body>
				<p><img src="{$RootPath}Images/reportCyvetoLogo.gif" alt="CYVETO" /></p>
				<h1>Code Auditor Report: <xsl:value-of select="Job/JobName" /></h1>
				<xsl:if test="string(Job/JobNote)">
					<p><xsl:value-of select="Job/JobNote" /></p>
				</xsl:if>
				<p><a href="#summary">Summary</a> | <a href="#byfile">Matches by file</a> | <a href="#byrule">Matches by rule</a> | <a href="#job">Paths and rules</a></p>

				<h2><a name="summary">Summary</a></h2>
				<xsl:apply-templates select="Summary" />

				<h2><a name="byfile">Matches by file</a></h2>
				<xsl:if test="not(Report)"><p>No matches.</p></xsl:if>
				<xsl:for-each select="Report[generate-id() = generate-id(key('byFile', FileName)[1])]">
					<xsl:sort select="FileName" />
					<h3><xsl:value-of select="FileName" /></h3>
					<table border="1" cellpadding="3" cellspacing="0">
						<tr><th>Rule</th><th>Search string</th><th>Lines</th><th>Replaced lines</th><th>Notes</th></tr>
						<xsl:for-each select="key('byFile', FileName)">
							<xsl:sort select="RuleName" />
							<tr>
								<td><xsl:value-of select="RuleName" /></td>
								<td><xsl:value-of select="SearchString" /></td>
								<xsl:call-template name="matchCells" />
							</tr>
						</xsl:for-each>
					</table>
				</xsl:for-each>

				<h2><a name="byrule">Matches by rule</a></h2>
				<xsl:if test="not(Report)"><p>No matches.</p></xsl:if>
				<xsl:for-each select="Report[generate-id() = generate-id(key('byRule', RuleName)[1])]">
					<xsl:sort select="RuleName" />
					<h3><xsl:value-of select="RuleName" /></h3>
					<p>Search string: <xsl:value-of select="SearchString" /> (<xsl:call-template name="checkWhat" />)</p>
					<table border="1" cellpadding="3" cellspacing="0">
						<tr><th>File</th><th>Lines</th><th>Replaced lines</th><th>Notes</th></tr>
						<xsl:for-each select="key('byRule', RuleName)">
							<xsl:sort select="FileName" />
							<tr>
								<td><xsl:value-of select="FileName" /></td>
								<xsl:call-template name="matchCells" />
							</tr>
						</xsl:for-each>
					</table>
				</xsl:for-each>

				<h2><a name="job">Paths and rules</a></h2>
				<h3>Paths</h3>
				<table border="1" cellpadding="3" cellspacing="0">
					<tr><th>Location</th><th>Type</th><th>Subfolders</th><th>Enabled</th><th>Root URL</th><th>Excluded</th></tr>
					<xsl:for-each select="Path">
						<tr>
							<td><xsl:value-of select="PathLoc" /></td>
							<td>
								<xsl:choose>
									<xsl:when test="PathType = 1">File</xsl:when>
									<xsl:when test="PathType = 2">Folder</xsl:when>
									<xsl:when test="PathType = 3">URL</xsl:when>
									<xsl:otherwise><xsl:value-of select="PathType" /></xsl:otherwise>
								</xsl:choose>
							</td>
							<td><xsl:value-of select="PathRecurse" /></td>
							<td><xsl:value-of select="PathEnabled" /></td>
							<td><xsl:value-of select="RootUrl" /></td>
							<td><xsl:value-of select="PathException" /></td>
						</tr>
					</xsl:for-each>
				</table>
				<h3>Rules</h3>
				<table border="1" cellpadding="3" cellspacing="0">
					<tr><th>Rule</th><th>Enabled</th><th>Checks</th><th>Search string</th><th>Files</th><th>Should exist</th><th>Exceptions</th></tr>
					<xsl:for-each select="Rule">
						<xsl:variable name="ruleId" select="RuleID" />
						<tr>
							<td><xsl:value-of select="RuleName" /></td>
							<td><xsl:value-of select="../JobRule[RuleID = $ruleId]/IsEnabled" /></td>
							<td><xsl:call-template name="checkWhat" /></td>
							<td><xsl:value-of select="SearchString" /></td>
							<td><xsl:value-of select="FileFilter" /></td>
							<td><xsl:value-of select="ShouldExist" /></td>
							<td>
								<xsl:for-each select="../RuleException[RuleID = $ruleId]">
									<xsl:value-of select="ExceptionName" />: <xsl:value-of select="SearchString" />
									in the file <xsl:choose><xsl:when test="SearchIn = 'true'">name</xsl:when><xsl:otherwise>contents</xsl:otherwise></xsl:choose>,
									should exist: <xsl:value-of select="ShouldExist" /><br />
								</xsl:for-each>
							</td>
						</tr>
					</xsl:for-each>
				</table>
			</body>
		</html>
	</xsl:template>

	<xsl:template match="Summary">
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
	</xsl:template>

	<!-- The line numbers, replaced lines and notes of one Report row. -->
	<xsl:template name="matchCells">
		<td><xsl:value-of select="LineNumber" /></td>
		<td><xsl:value-of select="ReplacedLines" /></td>
		<td><pre><xsl:value-of select="Notes" /></pre></td>
	</xsl:template>

	<!-- What a rule checks, from its CheckWhat (RuleCheckWhat). -->
	<xsl:template name="checkWhat">
		<xsl:choose>
			<xsl:when test="CheckWhat = 0">file contents</xsl:when>
			<xsl:when test="CheckWhat = 1">file name</xsl:when>
			<xsl:when test="CheckWhat = 2">HTML validation</xsl:when>
			<xsl:otherwise><xsl:value-of select="CheckWhat" /></xsl:otherwise>
		</xsl:choose>
	</xsl:template>
</xsl:stylesheet>
