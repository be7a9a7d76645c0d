/*
 * Measures local clock time between a Start call and a later Stop call.
 */
using System;

namespace ZALDETIA.SchedulerNET
{
	public class DATimer
	{
		DateTime dtStart;
		DateTime dtStop;
		public void Start()
		{
			dtStart = DateTime.Now;
		}
		public void Stop()
		{
			dtStop = DateTime.Now;
		}
		public TimeSpan ElapsedTime
		{
			get
			{
				// Meaningful only after Start then Stop, because an unset field holds
				// DateTime.MinValue.
				return dtStop.Subtract(dtStart);
			}
		}
	}
}
