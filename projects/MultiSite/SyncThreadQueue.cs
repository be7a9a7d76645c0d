/*
 * Runs queue processing in the background for each configured multi-site endpoint. LoadConfigs
 * reads setup.config from the install folder, or the folder above it. It builds one
 * SyncQueueProcessing per valid server or client entry and reads an optional throttle interval.
 * Start gives each processor its own BackgroundWorker, which loops: sleep for the interval, then
 * process the next queue item, until Stop sets the shared stop flag. The enums define the roles,
 * sync types, directions and lock options that are stored in the queue.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml;

namespace MultiSite
{
	public class SyncThreadQueue
	{
		private string m_sAppPath;

		private List<SyncQueueProcessing> m_sqpList;
		private List<BackgroundWorker> m_bgwList;

		private bool m_IsStopping;

		/// <summary>
		/// Milliseconds slept before each queue poll. Replaced by a throttleinterval setting when
		/// that setting parses as an integer.
		/// </summary>
		private int m_iThrottleInterval = 1000;

		public SyncThreadQueue()
		{
			SyncThreadQueueConstructor();
		}

		public SyncThreadQueue(string InstallPath)
		{
			m_sAppPath = InstallPath;
			SyncThreadQueueConstructor();
		}

		private void SyncThreadQueueConstructor()
		{
			m_sqpList = new List<SyncQueueProcessing>();
			LoadConfigs();
		}

		private void LoadConfigs()
		{
			// Without an install path, the folder of this assembly is used.
			if (m_sAppPath == null || m_sAppPath.Length == 0)
			{
				m_sAppPath = typeof(SyncThreadQueue).Assembly.Location;
				m_sAppPath = Path.GetDirectoryName(m_sAppPath);
			}

			string sSetupPath = m_sAppPath + @"\setup.config";
			if (!File.Exists(sSetupPath))
			{
				// look for it one dir up - development
				sSetupPath = m_sAppPath + @"\..\setup.config";
			}

			if (File.Exists(sSetupPath))
			{
				FileStream oStream = new FileStream(sSetupPath, FileMode.Open, FileAccess.Read);
				XmlDocument oXmlDoc = new XmlDocument();
				try
				{
					oXmlDoc.Load(oStream);
				}
				finally
				{
					oStream.Close();
				}

				foreach (XmlNode xnConfig in oXmlDoc.DocumentElement.ChildNodes)
				{
					if (xnConfig.NodeType == XmlNodeType.Element)
					{
						// Elements with neither attributes nor children are skipped. The value
						// comes from the first attribute if there is one, otherwise from the inner
						// text; for example, <throttleinterval value="500"/> yields 500.
						if (xnConfig.Attributes.Count > 0 || xnConfig.ChildNodes.Count > 0)
						{
							string val = "";

							if (xnConfig.Attributes.Count > 0)
							{
								XmlAttribute xa = xnConfig.Attributes[0];
								string name = xa.Name.ToLower();
								val = xa.Value;
							}
							else
							{
								val = xnConfig.InnerText;
							}

							switch (xnConfig.Name.ToLower())
							{
								case "multisiteservers":
									foreach (XmlNode xnServer in xnConfig)
									{
										// Each server entry needs type and installpath attributes.
										// A type other than server or client, or an empty path, is
										// skipped.
										if (xnServer.Attributes != null && xnServer.Attributes.Count > 0 &&
										    xnServer.Attributes["type"] != null && xnServer.Attributes["installpath"] != null)
										{
											string sType = xnServer.Attributes["type"].Value;
											string sInstallPath = xnServer.Attributes["installpath"].Value;

											RemotingServerType rst = RemotingServerType.NotSet;
											if (sType.ToLower().Trim() == "server")
											{
												rst = RemotingServerType.Server;
											}
											else if (sType.ToLower().Trim() == "client")
											{
												rst = RemotingServerType.Client;
											}

											if (rst != RemotingServerType.NotSet &&
											    sInstallPath != null && sInstallPath.Length > 0)
											{
												SyncQueueProcessing sqp = new SyncQueueProcessing(rst, sInstallPath);
												m_sqpList.Add(sqp);
											}
										}
									}
									break;
								case "throttleinterval":
									int iInterval;
									if (Int32.TryParse(val, out iInterval))
									{
										m_iThrottleInterval = iInterval;
									}
									break;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Builds a fresh worker list and starts one worker per processor, passing the processor as
		/// the worker argument.
		/// </summary>
		public void Start()
		{
			m_IsStopping = false;

			m_bgwList = new List<BackgroundWorker>();

			foreach (SyncQueueProcessing sqp in m_sqpList)
			{
				BackgroundWorker bgw = new BackgroundWorker();
				bgw.WorkerSupportsCancellation = true;

				m_bgwList.Add(bgw);

				bgw.DoWork += bgw_DoWork;
				bgw.ProgressChanged += bgw_ProgressChanged;
				bgw.Disposed += bgw_Disposed;

				bgw.RunWorkerAsync(sqp);
			}
		}

		/// <summary>
		/// Sets the flag that every worker loop checks before sleeping, and also requests
		/// cancellation on each worker.
		/// </summary>
		public void Stop()
		{
			m_IsStopping = true;

			if (m_bgwList != null)
			{
				foreach (BackgroundWorker bgw in m_bgwList)
				{
					bgw.CancelAsync();
				}
			}
		}

		private void bgw_Disposed(object sender, EventArgs e)
		{
		}

		private void bgw_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
		}

		private void bgw_DoWork(object sender, DoWorkEventArgs e)
		{
			SyncQueueProcessing sqp = (SyncQueueProcessing) e.Argument;
			if (sqp != null)
			{
				// The loop ends through the m_IsStopping check. A stop requested mid-iteration
				// takes effect only after the current sleep and queue item finish.
				while (!e.Cancel)
				{
					if (m_IsStopping)
					{
						return;
					}

					System.Threading.Thread.Sleep(m_iThrottleInterval);
					sqp.ProcessNextQueueItem();
				}
			}
			else
			{
				throw new Exception("SyncQueueProcessing object cannot be null");
			}
		}
	}

	public enum RemotingServerType
	{
		NotSet,
		Server,
		Client
	}

	public enum SyncType
	{
		/// <summary>
		/// These values are stored as integers in the queue and in the SyncData XML, so existing
		/// numbers must not change.
		/// </summary>
		Normal = 1,
		SingleField = 2,
		SingleRecord = 3,
		DeleteSingleRecord = 4,
		ExecuteSql = 5
	}

	public enum SyncDirection
	{
		/// <summary>
		/// Sent as a bit parameter, so only 0 and 1 fit.
		/// </summary>
		Outgoing = 0,
		Incoming = 1
	}

	public enum LockOptions
	{
		/// <summary>
		/// Written into SyncData as integers, so existing numbers must stay fixed.
		/// </summary>
		Unlock = 0,
		Lock = 1,
		NoChange = 2
	}
}
