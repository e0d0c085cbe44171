// Stand-in for the Windows Task Scheduler library (namespace TaskScheduler): a trigger that
// starts its task every day at one time.
using System;

namespace TaskScheduler
{
	/// <summary>
	/// Runs the task every day at StartHour:StartMinute.
	/// </summary>
	public class Trigger
	{
		private short _startHour;
		private short _startMinute;

		public Trigger(short hour, short minutes)
		{
			if(hour < 0 || hour > 23)
				throw new ArgumentOutOfRangeException("hour");
			if(minutes < 0 || minutes > 59)
				throw new ArgumentOutOfRangeException("minutes");
			_startHour = hour;
			_startMinute = minutes;
		}

		public short StartHour
		{
			get { return _startHour; }
		}

		public short StartMinute
		{
			get { return _startMinute; }
		}

		/// <summary>
		/// When it runs, for example "At 09:00 every day".
		/// </summary>
		public override string ToString()
		{
			return string.Format("At {0:00}:{1:00} every day", _startHour, _startMinute);
		}
	}
}
