// Stand-in for the Windows Task Scheduler library (namespace TaskScheduler): one task, stored as
// an XML file by Save. Its property sheet is a small dialog that sets one daily start time.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace TaskScheduler
{
	/// <summary>
	/// A program to run, with its arguments, folder, comment and triggers.
	/// </summary>
	public class Task
	{
		/// <summary>
		/// The pages a property sheet shows.
		/// </summary>
		[Flags]
		public enum PropPages
		{
			Task = 0x01,
			Schedule = 0x02,
			Settings = 0x04
		}

		private string _name;
		private string _file;
		private List<Trigger> _triggers = new List<Trigger>();

		public string ApplicationName = "";
		public string Parameters = "";
		public string WorkingDirectory = "";
		public string Comment = "";

		internal Task(string name, string file)
		{
			_name = name;
			_file = file;
		}

		/// <summary>
		/// The task's name, without the ".job" suffix.
		/// </summary>
		public string Name
		{
			get { return _name; }
		}

		public List<Trigger> Triggers
		{
			get { return _triggers; }
		}

		internal static Task Load(string name, string file)
		{
			Task task = new Task(name, file);
			XmlDocument doc = new XmlDocument();
			doc.Load(file);
			XmlElement root = doc.DocumentElement;
			task.ApplicationName = root.GetAttribute("ApplicationName");
			task.Parameters = root.GetAttribute("Parameters");
			task.WorkingDirectory = root.GetAttribute("WorkingDirectory");
			task.Comment = root.GetAttribute("Comment");
			foreach(XmlElement trigger in root.GetElementsByTagName("DailyTrigger"))
				task.Triggers.Add(new Trigger(short.Parse(trigger.GetAttribute("StartHour")), short.Parse(trigger.GetAttribute("StartMinute"))));
			return task;
		}

		public void Save()
		{
			XmlDocument doc = new XmlDocument();
			XmlElement root = doc.CreateElement("Task");
			doc.AppendChild(root);
			root.SetAttribute("ApplicationName", ApplicationName);
			root.SetAttribute("Parameters", Parameters);
			root.SetAttribute("WorkingDirectory", WorkingDirectory);
			root.SetAttribute("Comment", Comment);
			foreach(Trigger trigger in _triggers)
			{
				XmlElement element = doc.CreateElement("DailyTrigger");
				element.SetAttribute("StartHour", trigger.StartHour.ToString());
				element.SetAttribute("StartMinute", trigger.StartMinute.ToString());
				root.AppendChild(element);
			}
			Directory.CreateDirectory(System.IO.Path.GetDirectoryName(_file));
			doc.Save(_file);
		}

		/// <summary>
		/// Asks for the daily start time. OK replaces the triggers with one daily trigger at that
		/// time, saves the task and returns true; Cancel changes nothing and returns false.
		/// </summary>
		public bool DisplayPropertySheet(PropPages pages)
		{
			DateTime start = DateTime.Today.AddHours(9);
			if(_triggers.Count > 0)
				start = DateTime.Today.AddHours(_triggers[0].StartHour).AddMinutes(_triggers[0].StartMinute);

			using(Form form = new Form())
			{
				form.Text = _name;
				form.FormBorderStyle = FormBorderStyle.FixedDialog;
				form.MinimizeBox = form.MaximizeBox = false;
				form.StartPosition = FormStartPosition.CenterScreen;
				form.ClientSize = new Size(360, 130);

				Label command = new Label();
				command.Text = "Runs: " + ApplicationName + " " + Parameters;
				command.AutoEllipsis = true;
				command.SetBounds(12, 12, 336, 20);
				command.Visible = (pages & PropPages.Task) != 0;

				Label label = new Label();
				label.Text = "Run every day at:";
				label.SetBounds(12, 46, 120, 20);

				DateTimePicker time = new DateTimePicker();
				time.Format = DateTimePickerFormat.Custom;
				time.CustomFormat = "HH:mm";
				time.ShowUpDown = true;
				time.Value = start;
				time.SetBounds(140, 42, 80, 24);

				Button ok = new Button();
				ok.Text = "OK";
				ok.DialogResult = DialogResult.OK;
				ok.SetBounds(192, 92, 75, 26);

				Button cancel = new Button();
				cancel.Text = "Cancel";
				cancel.DialogResult = DialogResult.Cancel;
				cancel.SetBounds(273, 92, 75, 26);

				form.Controls.AddRange(new Control[] { command, label, time, ok, cancel });
				form.AcceptButton = ok;
				form.CancelButton = cancel;

				if(form.ShowDialog() != DialogResult.OK)
					return false;

				_triggers.Clear();
				_triggers.Add(new Trigger((short)time.Value.Hour, (short)time.Value.Minute));
				Save();
				return true;
			}
		}
	}
}
