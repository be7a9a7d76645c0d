using System;
using System.Data.SqlClient;
using System.IO;
using System.Net.Mail;
using System.Reflection;
using TormeVex.Purchasing;
using ZALDETIA.TrackingShared;
using ZALDETIA.InventoryManager;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Base for every programming point set; the scheduler reaches hooks only through Instance, so
	/// a plug-in derives from this class and overrides just the hooks it needs.
	/// </summary>
	public abstract class ACalnovioProgrammingPoints
	{
		#region static declarations
		private static SchedulerConfiguration _schedulerConfig = null;
		private static ACalnovioProgrammingPoints _instance = null;
		private static object _initlock = new object();

		/// <summary>
		/// The gets or set the currently active scheduler configuratino used
		/// </summary>
		protected static SchedulerConfiguration SchedulerConfig
		{
			get
			{
				// Null until Initialize runs, so reading the configuration earlier throws instead
				// of returning null.
				if (_schedulerConfig == null)
				{
					throw new Exception("Calnovio programming points have been accessed before they are initialized.");
				}
				return _schedulerConfig;
			}
			private set
			{
				_schedulerConfig = value;
			}
		}

		/// <summary>
		/// gets the instance of the Calnovio programming points
		/// </summary>
		public static ACalnovioProgrammingPoints Instance
		{
			get
			{
				if (_instance == null)
				{
					throw new Exception("Calnovio programming points have been accessed before they are initialized.");
				}
				return _instance;
			}
		}

		/// <summary>
		/// Initializes the CalnovioProgramming points
		/// </summary>
		/// <param name="schedulerConfig">scheduler configuration</param>
		public static void Initialize(SchedulerConfiguration schedulerConfig)
		{
			Initialize(schedulerConfig, null);
		}

		/// <summary>
		/// Initializes the MaserpointProgramming points
		/// </summary>
		/// <param name="schedulerConfig">scheduler configuration</param>
		/// <param name="overridePath">path to load Programming Point assembly from</param>
		public static void Initialize(SchedulerConfiguration schedulerConfig, string overridePath)
		{
			// Double-checked lock: the outer test skips the lock once set, the inner one stops two
			// threads from both loading the plug-in. A later call with a different configuration
			// is ignored.
			if (_instance == null)
			{
				lock (_initlock)
				{
					if (_instance == null)
					{
						// The configuration is stored before loading so a plug-in constructor can
						// already read SchedulerConfig.
						_schedulerConfig = schedulerConfig;
						_instance = LoadAndInitPP(schedulerConfig, overridePath);
					}
				}
			}
		}

		/// <summary>
		/// Load the calnovio programming assembly, if there is one, else return a new Calnovio
		/// </summary>
		/// <param name="schedulerConfig"></param>
		/// <param name="overridePath"></param>
		/// <returns></returns>
		private static ACalnovioProgrammingPoints LoadAndInitPP(SchedulerConfiguration schedulerConfig, string overridePath)
		{
			string SchedulerAssembly = typeof(ACalnovioProgrammingPoints).Assembly.GetName().Name;

			// When the configuration names this assembly and the built-in class, it is constructed
			// directly with no reflection load.
			if (schedulerConfig.ProgrammingPointAssembly.Equals(SchedulerAssembly, StringComparison.InvariantCultureIgnoreCase) &&
				schedulerConfig.ProgrammingPointClass.Equals(typeof(CalnovioProgrammingPoints).FullName, StringComparison.InvariantCultureIgnoreCase))
			{
				return new CalnovioProgrammingPoints();
			}
			else
			{
				ACalnovioProgrammingPoints returnValue = null;
				string programmingPointAssembly = schedulerConfig.ProgrammingPointAssembly;
				Assembly programmingPointObjectAssembly = null;
				// Load order: an override folder first, then the application path, then the
				// assembly name through normal probing.
				if (!string.IsNullOrEmpty(overridePath))
				{
					programmingPointObjectAssembly = Assembly.LoadFrom(Path.Combine(overridePath, programmingPointAssembly + ".dll"));
				}
				else if (!string.IsNullOrEmpty(schedulerConfig.ApplicationPath))
				{
					// Plain concatenation, so ApplicationPath must end with a directory separator;
					// "C:\App" and "Sched" would give "C:\AppSched.dll".
					programmingPointObjectAssembly = Assembly.LoadFrom(schedulerConfig.ApplicationPath + programmingPointAssembly + ".dll");
				}
				else
				{
					programmingPointObjectAssembly = Assembly.Load(programmingPointAssembly);
				}
				string programmingPointClass = schedulerConfig.ProgrammingPointClass;

				if (programmingPointObjectAssembly != null)
					returnValue = (ACalnovioProgrammingPoints)programmingPointObjectAssembly.CreateInstance(programmingPointClass, true);

				// CreateInstance returns null when the class name is not found, which is turned
				// into a descriptive exception here.
				if (returnValue == null)
				{
					throw new ApplicationException("Could not create Programming Point object " + programmingPointAssembly + "." + programmingPointClass);
				}
				return returnValue;
			}
		}
		#endregion static delcarations

		#region Public Programming Points

		/// <summary>
		/// Programming point for overriding the 'redating' action for a Work Order
		/// </summary>
		/// <param name="Params">Parameter object</param>
		/// <returns>Results object</returns>
		public virtual ReDateWorkOrderResults ReDateWorkOrders(ReDateWorkOrderParams Params)
		{
			// Null tells the caller no override ran; an override returns a results object.
			return null;
		}

		/// <summary>
		/// Programming point for before rework code has executed
		/// </summary>
		/// <param name="param">Parameter object</param>
		/// <returns>Results object</returns>
		public virtual BeforeReworkWorkOrderResults BeforeReworkWorkOrder(BeforeReworkWorkOrderParams param)
		{
			// The default returns all flags false, so rework goes ahead and nothing is skipped.
			return new BeforeReworkWorkOrderResults();
		}

		/// <summary>
		/// Add custom programming point after inventory adjustment was successfully made.
		/// </summary>
		/// <param name="param">Parameter object</param>
		/// <returns></returns>
		/// 
		/// Please keep in mind that this programming point always runs when running inventory adjustment for a Qty reason only, and it might not run for all inventory adjustment events.
		public virtual void AfterInventoryAdjustmentCommitScan(AfterInventoryAdjustmentCommitScanParams param)
		{
		}

		/// <summary>
		/// After creation/modification of Purchase Order in Scheduler - After PO is modified and 'Save PO and Close' button is used in Scheduler.
		/// Values can be changed on loaded instance only so don't save to database. 
		/// </summary>
		/// <param name="param">Parameter object</param>
		public virtual void AfterLoadPurchaseOrderFromDatabase(AfterLoadPurchaseOrderFromDatabaseParams param)
		{
		}

		/// <summary>
		/// Calnovio programming points for when you decide to use an alternate login process called from the mplogic.cs ProcessInitialLoginPoint(...)
		/// </summary>
		/// <param name="alternateMPLoginProcessData">the arguments and data that would be defined from the parameters of a scheduler.exe</param>
		public virtual void AlternateCalnovioLoginProcess(AlternateMPLoginProcessData alternateMPLoginProcessData)
		{
			
		}
		#endregion Public Programming Points
	}
}
