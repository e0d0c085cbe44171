-- Schema and seed of the CYVETO Code Auditor database (an SQLite file, CodeAuditor.mdb, made at build time).
CREATE TABLE [Job] (JobID INTEGER PRIMARY KEY, JobName TEXT, JobNote TEXT, EmailXml TEXT,
  DateCreated DATETIME, DateUpdated DATETIME, EmpCreated TEXT, EmpUpdated TEXT);
CREATE TABLE [Rule] (RuleID INTEGER PRIMARY KEY, RuleName TEXT, RuleNote TEXT, CheckWhat SMALLINT,
  SearchString TEXT, FileFilter TEXT, ShouldExist BIT, ShouldReplace BIT, ReplaceString TEXT, ReplaceMode SMALLINT,
  DateCreated DATETIME, DateUpdated DATETIME, EmpCreated TEXT, EmpUpdated TEXT);
CREATE TABLE [JobRule] (JobRuleID INTEGER PRIMARY KEY, JobID INTEGER, RuleID INTEGER, IsEnabled BIT, JobRuleNote TEXT,
  DateCreated DATETIME, DateUpdated DATETIME, EmpCreated TEXT, EmpUpdated TEXT);
CREATE TABLE [Path] (PathID INTEGER PRIMARY KEY, JobID INTEGER, PathType SMALLINT, PathLoc TEXT, PathRecurse BIT,
  PathEnabled BIT, PathException TEXT, RootUrl TEXT);
CREATE TABLE [RuleException] (RuleExceptionID INTEGER PRIMARY KEY, RuleID INTEGER, ExceptionName TEXT, SearchString TEXT,
  ShouldExist BIT, SearchIn BIT, DateCreated DATETIME, DateUpdated DATETIME, EmpCreated TEXT, EmpUpdated TEXT);
CREATE TABLE [Report] (ReportID INTEGER PRIMARY KEY, JobID INTEGER, RuleID INTEGER, FileName TEXT, LineNumber TEXT,
  ReplacedLines TEXT, Notes TEXT, DateCreated DATETIME, DateUpdated DATETIME, EmpCreated TEXT, EmpUpdated TEXT);
CREATE TABLE [Settings] ([Name] TEXT PRIMARY KEY, [Value] TEXT);

-- The codes Job.Execute writes for failures; the standard report joins Report to Rule.
INSERT INTO [Rule] (RuleID, RuleName, RuleNote, CheckWhat, SearchString, FileFilter, ShouldExist, ShouldReplace, ReplaceMode)
  VALUES (-1, 'File could not be loaded', '', 0, '', '', 0, 0, 0);
INSERT INTO [Rule] (RuleID, RuleName, RuleNote, CheckWhat, SearchString, FileFilter, ShouldExist, ShouldReplace, ReplaceMode)
  VALUES (-2, 'File or folder not found', '', 0, '', '', 0, 0, 0);
INSERT INTO [Rule] (RuleID, RuleName, RuleNote, CheckWhat, SearchString, FileFilter, ShouldExist, ShouldReplace, ReplaceMode)
  VALUES (-3, 'Access export failed', '', 0, '', '', 0, 0, 0);
INSERT INTO [Rule] (RuleID, RuleName, RuleNote, CheckWhat, SearchString, FileFilter, ShouldExist, ShouldReplace, ReplaceMode, DateCreated, DateUpdated, EmpCreated, EmpUpdated)
  VALUES (1, 'TODO comments', 'Finds TODO notes left in the code', 0, 'TODO', '*.*', 0, 0, 0, '2026-01-01 00:00:00', '2026-01-01 00:00:00', 'setup', 'setup');

INSERT INTO [Job] (JobID, JobName, JobNote, EmailXml, DateCreated, DateUpdated, EmpCreated, EmpUpdated)
  VALUES (1, 'Sample Job', 'Add the folders to check and the rules to apply', '', '2026-01-01 00:00:00', '2026-01-01 00:00:00', 'setup', 'setup');

-- SmtpServer: Base64 of "localhost", the mail stand-in.
INSERT INTO [Settings] ([Name], [Value]) VALUES ('SmtpServer', 'bG9jYWxob3N0');
