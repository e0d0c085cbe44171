// Stand-in for the Windows Task Scheduler library (namespace TaskScheduler). Tasks are kept as
// one XML file per task, "<name>.job", in one folder: $TASKSCHEDULER_DIR when set, otherwise
// TaskScheduler under the user's local application data folder. Nothing runs the tasks.
using System;
using System.Collections;
using System.IO;

namespace TaskScheduler
{
	/// <summary>
	/// The folder of scheduled tasks. Task names may be given with or without the ".job" suffix.
	/// </summary>
	public class ScheduledTasks
	{
		private const string suffix = ".job";
		private string _folder;

		public ScheduledTasks()
		{
			_folder = Environment.GetEnvironmentVariable("TASKSCHEDULER_DIR");
			if(_folder == null || _folder == "")
				_folder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TaskScheduler");
		}

		/// <summary>
		/// The names of the stored tasks, each with the ".job" suffix.
		/// </summary>
		public string[] GetTaskNames()
		{
			if(!Directory.Exists(_folder))
				return new string[0];

			ArrayList names = new ArrayList();
			foreach(string file in Directory.GetFiles(_folder, "*" + suffix))
				names.Add(Uri.UnescapeDataString(System.IO.Path.GetFileName(file)));
			names.Sort();
			return (string[])names.ToArray(typeof(string));
		}

		/// <summary>
		/// The stored task of that name, or null when there is none.
		/// </summary>
		public Task OpenTask(string name)
		{
			string file = FileOf(name);
			if(!File.Exists(file))
				return null;
			return Task.Load(TaskName(name), file);
		}

		/// <summary>
		/// A new task, stored when it is saved. Throws if a task of that name exists.
		/// </summary>
		public Task CreateTask(string name)
		{
			string file = FileOf(name);
			if(File.Exists(file))
				throw new ArgumentException("A task named " + TaskName(name) + " already exists.", "name");
			return new Task(TaskName(name), file);
		}

		/// <summary>
		/// Removes the task; false when there was none.
		/// </summary>
		public bool DeleteTask(string name)
		{
			string file = FileOf(name);
			if(!File.Exists(file))
				return false;
			File.Delete(file);
			return true;
		}

		private static string TaskName(string name)
		{
			if(name.EndsWith(suffix, StringComparison.OrdinalIgnoreCase))
				return name.Substring(0, name.Length - suffix.Length);
			return name;
		}

		private string FileOf(string name)
		{
			// Characters that would act as path separators are escaped, and '%' so the escaping
			// can be undone.
			string file = TaskName(name).Replace("%", "%25").Replace("/", "%2F").Replace("\\", "%5C") + suffix;
			return System.IO.Path.Combine(_folder, file);
		}
	}
}
