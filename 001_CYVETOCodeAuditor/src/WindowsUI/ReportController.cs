/*
 * Turns a job's audit results into report files and e-mail. GenerateReport saves a Standard or
 * Summary report as XML that refers to its XSLT stylesheet. SendReportEmail renders the summary
 * into an HTML body, attaches images and a detailed HTML rendering, and sends the message over
 * SMTP. GetReportGenerator is the single place that maps the UI report type to a business report,
 * a file name and a stylesheet path.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Web.Mail;

using CYVETO.CodeAuditor.Business;
using Path = System.IO.Path;

namespace CYVETO.CodeAuditor.WindowsUI
{
	public enum ReportType
	{
		Standard,
		Summary
	}

	public class ReportController
	{
		/// <summary>
		/// Set at construction; every report, file name and e-mail field comes from this job.
		/// </summary>
		private Job _job;

		public ReportController(Job job)
		{
			_job = job;
		}

        public string GenerateReport(ReportType type)
        {
            return GenerateReport(type, null);
        }

		/// <summary>
		/// Directory.CreateDirectory creates any missing folders and returns an existing folder
		/// unchanged. Either the given reportDirectory or the Reports folder beside the program
		/// therefore exists before saving. The method returns the full path of the XML file.
		/// </summary>
		public string GenerateReport(ReportType type, string reportDirectory)
		{
		    string exeDir = AppDomain.CurrentDomain.BaseDirectory;
		    string saveDir = Path.Combine(exeDir, "Reports");

		    if (reportDirectory != null)
		    {
		        saveDir = Directory.CreateDirectory(reportDirectory).FullName;
		    }
		    else
		    {
                saveDir = Directory.CreateDirectory(Path.Combine(exeDir, "Reports")).FullName;
		    }

		    Report report;
			string xmlPath, xsltPath;
			GetReportGenerator(type, out report, out xmlPath, out xsltPath);

			// Both names are relative. For a job named "Web: App", a Standard report goes to
			// saveDir/Web App - Standard Report.xml and refers to Reports/Xsl/StandardReport.xslt
			// beside the program by its file: address, which holds no spaces.
			xmlPath = Path.Combine(saveDir, xmlPath);
			xsltPath = Path.Combine(exeDir, "Reports", xsltPath);

			report.SaveToXml(xmlPath, new Uri(xsltPath).AbsoluteUri);
			return xmlPath;
		}

		public void SendReportEmail(ReportType type)
		{
			MailMessage message = new MailMessage();
			SmtpMail.SmtpServer = Settings.GetValue("SmtpServer");
			message.BodyFormat = MailFormat.Html;
			message.To = _job.EmailTo;
			message.From = "Info vendor.example (info@vendor.example)";
			message.Cc = _job.EmailCc;
			message.Bcc = _job.EmailBcc;
			message.Subject = _job.EmailSubject;

		    string exeDir = AppDomain.CurrentDomain.BaseDirectory;
		    string saveDir = Path.Combine(exeDir, "Reports");
		    saveDir = Directory.CreateDirectory(Path.Combine(exeDir, "Reports")).FullName;

            // The images are attached by file name so the hidden img tags in the body can refer to
            // them. They must already exist under Reports/Images.
            message.Attachments.Add(new MailAttachment(Path.Combine(saveDir, "Images", "ft_cyveto.gif")));
            message.Attachments.Add(new MailAttachment(Path.Combine(saveDir, "Images", "reportCyvetoLogo.gif")));
            message.Attachments.Add(new MailAttachment(Path.Combine(saveDir, "Images", "plus.gif")));
            message.Attachments.Add(new MailAttachment(Path.Combine(saveDir, "Images", "minus.gif")));
		    string defaultXml, defaultXslt;
		    Report summaryReport;
		    // The summary body uses EmailTemplate.xslt, resolved under the program's Reports
		    // folder, which is the same folder GenerateReport uses for stylesheets.
		    GetReportGenerator(ReportType.Summary, out summaryReport, out defaultXml, out defaultXslt);

			defaultXml = Path.Combine(saveDir, defaultXml);
			defaultXslt = Path.Combine(saveDir, defaultXslt);

			//This is the body of the email    
		    Report report = _job.CreateReport(Business.ReportType.SummaryReport);
			string reportTransformed = report.TransformReport(defaultXslt);

			message.Body = @"
				<html>
					<head>
					</head>
					<body>
				" + reportTransformed + @"		<img src='ft_cyveto.gif' width='0' height='0' style='display: none' />
						<img src='reportCyvetoLogo.gif' width='0' height='0' style='display: none' />
						<img src='plus.gif' width='0' height='0' style='display: none' />
						<img src='minus.gif' width='0' height='0' style='display: none' />
					</body>
				</html>
				";

            Directory.CreateDirectory(Path.Combine(saveDir, "Temp"));
			string filePath = Path.Combine(saveDir, "Temp", "DetailedReport.htm");

			// Writes the detailed rendering of the requested type to
			// Reports/Temp/DetailedReport.htm, replacing any earlier file. The using block closes
			// the file before it is attached and sent.
			using (StreamWriter sw = new StreamWriter(filePath))
			{
                GetReportGenerator(type, out report, out defaultXml, out defaultXslt);

				defaultXml = Path.Combine(saveDir, defaultXml);
				defaultXslt = Path.Combine(saveDir, defaultXslt);

                sw.Write(report.TransformReport(defaultXslt));
			}
			message.Attachments.Add(new MailAttachment(filePath));
			
			//This sends the mail	
			SmtpMail.Send(message);
		}

		/// <summary>
		/// Maps each supported UI type to its business report type, a sanitized XML file name and a
		/// stylesheet path relative to Reports. Any other value, such as an out-of-range cast,
		/// throws ApplicationException.
		/// </summary>
		private void GetReportGenerator(ReportType type, out Report generator,
			out string defaultXml, out string defaultXslt)
		{
			switch(type)
			{
				case ReportType.Standard:
					generator = _job.CreateReport(Business.ReportType.StandardReport);
					defaultXml = StripIllegalCharacters(_job.JobName) + " - Standard Report.xml";
					defaultXslt = Path.Combine("Xsl", "StandardReport.xslt");
					break;
				case ReportType.Summary:
					generator = _job.CreateReport(Business.ReportType.SummaryReport);
					defaultXml = StripIllegalCharacters(_job.JobName) + " Summary.xml";
					defaultXslt = Path.Combine("Xsl", "EmailTemplate.xslt");
					break;
				default:
					throw new ApplicationException("A request for an unsupported type of report is made.");
			}
		}

		private string StripIllegalCharacters(string s)
		{
			// Removes the characters Windows forbids in file names, so "A/B?" becomes "AB".
			return Regex.Replace(s, "[\\\\/:*?\"<>|]", ""); 
		}
	}
}
