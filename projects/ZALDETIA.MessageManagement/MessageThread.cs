/*
 * Polls the remote data access object on a background thread and raises the static RecieveMessage
 * event with each message it fetches. A timer sets a manual-reset event every 10 seconds. Cycle
 * fetches once and then waits on that event. Stop ends the loop by setting fKill, signalling the
 * event and joining the thread.
 */
using System;
using System.Threading;
using System.Timers;
using ZALDETIA.RemoteDataAccess ;

namespace ZALDETIA.MessageManagement
{
	public class MessageThread
	{
		public delegate void OnRecieveMessageHandler( string sXMLMessage );
		/// <summary>
		/// Being static, the event is shared by every MessageThread instance.
		/// </summary>
		public static event OnRecieveMessageHandler RecieveMessage;

		Thread t = null;
		bool fKill = false;

		RemoteDataAccess.RemoteDataAccess oRDA = null;
		System.Timers.Timer oTimer = null;
		ManualResetEvent eMRE = null;
		Guid gUserID;
		Guid gMachineID;

		public MessageThread( RemoteDataAccess.RemoteDataAccess oRDA, Guid gUserID , Guid gMachineID)
		{
			this.oRDA = oRDA;
			this.gUserID = gUserID;
			this.gMachineID = gMachineID;

			this.oTimer = new System.Timers.Timer();
			this.oTimer.Elapsed += new ElapsedEventHandler(OnTimedEvent);
			this.oTimer.Interval = 10000.0;
			this.oTimer.Enabled = true;

			this.eMRE = new ManualResetEvent( false );
		}

		private void OnTimedEvent(Object source, System.Timers.ElapsedEventArgs e)
		{
			this.eMRE.Set();
		}

		public void Start()
		{
			if ( t != null)
			{
				Stop();
			}
			fKill = false;
			this.oTimer.Enabled = true;
			t = new Thread( new ThreadStart( this.Cycle ) );
			t.Start();
		}

		public void Stop()
		{
			// tell the thread's cycle loop that it's time to end
			fKill = true;
			this.oTimer.Enabled = false;

			// kick the thread
			eMRE.Set();

			// wait until the thread completes its cycle
			if( t != null )
			{
				t.Join();
				t = null;
			}
		}

		private void Cycle()
		{
			while( !fKill )
			{
				try
				{
					string sMessage = "";
					WeltaRia.WebCommon.ReturnCodes rtn = new WeltaRia.WebCommon.ReturnCodes();
					rtn = oRDA.DoGetCurrentMessage( gMachineID , gUserID , ref sMessage);
					if ( rtn == WeltaRia.WebCommon.ReturnCodes.ReturnCodesComplete )
					{
						RecieveMessage( sMessage );
					}
				}
				catch{}
				eMRE.WaitOne();
				// Without this reset, the manual-reset event would stay signalled and the loop
				// would poll without pause.
				eMRE.Reset();
			}	
		}
	}
}
