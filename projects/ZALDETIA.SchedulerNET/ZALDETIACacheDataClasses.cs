/*
 * Plain data holders for the scheduler's cache: rework records for work centers and assemblies,
 * assembly sequences, assemblies, purchased-part views and history entries, plus two typed
 * ArrayList wrappers. The classes hold no logic: each property reads or writes one backing field
 * with no checks, so values are whatever callers assign. The only behavior is sorting. Both list
 * classes override the parameterless Sort to pass a HistoryEntryComparer, which compares
 * HistoryEntry objects by DateEntered.
 */
using System;
using System.Collections;


namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Pairs a work center ID with a capacity figure. The fields are public and unvalidated, and
	/// UsedCapacity is 0 until set.
	/// </summary>
	public class ReworkWorkcenterData
	{
		public int WorkCenterID;
		public double UsedCapacity;
	}

	/// <summary>
	/// Record of one assembly going through rework. WorkorderID is a string here, while
	/// ZALDETIAAssemblySeq.WorkOrderID is an int, so moving values between them needs a conversion.
	/// </summary>
	public class ReworkAssemblyData
	{
		public int AssemblyID;
		/// <summary>
		/// Rework maps an assembly from its old sequence to its new one. ReusePart decides whether
		/// the old sequence's part carries over, as described on ZALDETIAAssemblySeq.ReusePart.
		/// </summary>
		public int OldAssemblySeqID;
		public int NewAssemblySeqID;
		public bool ReusePart;
		/// <summary>
		/// Status here is the scheduling AssemblyStatus enum, while ZALDETIAAssemblySeq keeps its
		/// statuses as plain ints. Copying between the two needs an explicit cast.
		/// </summary>
		public TormeVex.Scheduling.AssemblyStatus Status;
		public TormeVex.Scheduling.AssemblyStatus MaximumStatusInSchedule;
		public string WorkorderID;
	}
	#region ZALDETIAAssemblySeq
	/// <summary>
	/// Mutable record tying an assembly and a work order to a sequence number, with status, rework,
	/// rush, reject and note details. Every property is a plain get/set over a private field. Unset
	/// strings are null and unset ints and bools are 0 and false, so readers must handle values
	/// that were never filled in.
	/// </summary>
	public class ZALDETIAAssemblySeq
	{
		private int gAssemblySequenceID;
		private int gAssemblyID;
		private int gWorkOrderID;
		private int iSequenceNumber;
		private bool bSpecialOrder;
		private int iStatus;
		private int iMaxInScheduleStatus;
		private bool bRework;
		private int iReworkCode;
		private string sReworkCodeName;
		private string sReworkComment;
		private string sReworkCause;
		private bool bRush;
		private bool bReject;
		private string sNote1;
		private string sNote2;
		private string  sEmployeeName;

		private bool bReusePart;

		/// <summary>
		/// Kept as a string, unlike the int assembly, sequence and work order IDs in this class.
		/// </summary>
		private string gReworkEmployeeID;

		/// <summary>
		/// Employee ID of the employee who performed REWORK 
		/// on this assembly earlier.
		/// </summary>
		public string ReworkEmployeeID
		{
			get
			{
				return gReworkEmployeeID;
			}
			set
			{
				gReworkEmployeeID = value;
			}
		}
		public string EmployeeName
		{
			get
			{
				return sEmployeeName;
			}
			set
			{
				sEmployeeName = value;
			}
		}

		public int AssemblySequenceID
		{
			get
			{
				return gAssemblySequenceID;
			}
			set
			{
				gAssemblySequenceID = value;
			}
		}
		public int AssemblyID
		{
			get
			{
				return gAssemblyID;
			}
			set
			{
				gAssemblyID = value;
			}
		}
		public int WorkOrderID
		{
			get
			{
				return gWorkOrderID;
			}
			set
			{
				gWorkOrderID = value;
			}
		}
		public int SequenceNumber
		{
			get
			{
				return iSequenceNumber;
			}
			set
			{
				iSequenceNumber = value;
			}
		}
		public bool SpecialOrder
		{
			get
			{
				return bSpecialOrder;
			}
			set
			{
				bSpecialOrder = value;
			}
		}
		public int Status
		{
			get
			{
				return iStatus;
			}
			set
			{
				iStatus = value;
			}
		}
		/// <summary>
		/// Backed by iMaxInScheduleStatus. Like Status it is an int, so comparing it with
		/// AssemblyStatus values needs a cast.
		/// </summary>
		public int MaximumStatusOnSchedules
		{
			get
			{
				return iMaxInScheduleStatus;
			}
			set
			{
				iMaxInScheduleStatus = value;
			}
		}
		/// <summary>
		/// Nothing in the class ties this flag to ReworkCode, ReworkCodeName, ReworkComment or
		/// ReworkCause. Those can be set or left empty whether Rework is true or false.
		/// </summary>
		public bool Rework
		{
			get
			{
				return bRework;
			}
			set
			{
				bRework = value;
			}
		}
		public int ReworkCode
		{
			get
			{
				return iReworkCode;
			}
			set
			{
				iReworkCode = value;
			}
		}
		public string ReworkCodeName
		{
			get
			{
				return sReworkCodeName;
			}
			set
			{
				sReworkCodeName = value;
			}
		}
		public string ReworkComment
		{
			get
			{
				return sReworkComment;
			}
			set
			{
				sReworkComment = value;
			}
		}
		public string ReworkCause
		{
			get
			{
				return sReworkCause;
			}
			set
			{
				sReworkCause = value;
			}
		}
		public bool Rush
		{
			get
			{
				return bRush;
			}
			set
			{
				bRush = value;
			}
		}
		public bool Reject
		{
			get
			{
				return bReject;
			}
			set
			{
				bReject = value;
			}
		}
		public string Note1
		{
			get
			{
				return sNote1;
			}
			set
			{
				sNote1 = value;
			}
		}
		public string Note2
		{
			get
			{
				return sNote2;
			}
			set
			{
				sNote2 = value;
			}
		}
		/// <summary>
		/// TRUE if the part from the assembly's previous sequence can be added
		///   to this assembly sequence's parts and schedules.  Checked when REWORK.
		/// </summary>
		public bool ReusePart
		{
			get
			{
				return bReusePart;
			}
			set
			{
				bReusePart = value;
			}
		}
	}
	#endregion

	#region ZALDETIAAssembly
	/// <summary>
	/// Assembly master record. Qty is a double, so fractional quantities are allowed. LastUpdated
	/// stays DateTime.MinValue until assigned, because DateTime is a value type.
	/// </summary>
	public class ZALDETIAAssembly
	{
		private int gID;
		private string sName;
		private double fQty;
		private bool bSpecialOrder;
		private string sDescription;
		private DateTime dtLastUpdated;
		public int ID
		{
			get
			{
				return gID;
			}
			set
			{
				gID = value;
			}
		}
		public string Name
		{
			get
			{
				return sName;
			}
			set
			{
				sName = value;
			}
		}
		public double Qty
		{
			get
			{
				return fQty;
			}
			set
			{
				fQty = value;
			}
		}
		public bool SpecialOrder
		{
			get
			{
				return bSpecialOrder;
			}
			set
			{
				bSpecialOrder = value;
			}
		}
		public string Description
		{
			get
			{
				return sDescription;
			}
			set
			{
				sDescription = value;
			}
		}
		public DateTime LastUpdated
		{
			get
			{
				return dtLastUpdated;
			}
			set
			{
				dtLastUpdated = value;
			}
		}
	}	
	#endregion

	#region PurchasePartView Class
	/// <summary>
	/// Flat view of a purchased part and its order and receipt dates. Only PONum starts as an empty
	/// string; the other strings start as null. All DateTime fields start at DateTime.MinValue, so
	/// an unset received date looks the same as one set to that minimum.
	/// </summary>
	public class PurchasePartView
	{
		string sPartNumber;
		int iPartSequence;
		string sAssembly;
		int iStatus;
		DateTime dtPurchaseDate;
		DateTime dtExpectedDate;
		string sDescription;
		string sComment;
		double fCost;
		double fQty;

		private string m_sPONum = string.Empty;

		public string PONum
		{
			get { return m_sPONum; }
			set { m_sPONum = value; }
		}
		public double Qty
		{
			get
			{
				return fQty;
			}
			set
			{
				fQty = value;
			}
		}
		public string PartNumber
		{
			get
			{
				return sPartNumber;
			}
			set
			{
				sPartNumber = value;
			}
		}

		public int PartSequence
		{
			get
			{
				return iPartSequence;
			}
			set
			{
				iPartSequence = value;
			}
		}

		public string Assembly
		{
			get
			{
				return sAssembly;
			}
			set
			{
				sAssembly = value;
			}
		}

		public int Status
		{
			get
			{
				return iStatus;
			}
			set
			{
				iStatus = value;
			}
		}

		public DateTime PurchaseDate
		{
			get
			{
				return dtPurchaseDate;
			}
			set
			{
				dtPurchaseDate = value;
			}
		}

		public DateTime ExpectedDate
		{
			get
			{
				return dtExpectedDate;
			}
			set
			{
				dtExpectedDate = value;
			}
		}
		public string Description
		{
			get
			{
				return sDescription;
			}
			set
			{
				sDescription = value;
			}
		}

		public string Comment
		{
			get
			{
				return sComment;
			}
			set
			{
				sComment = value;
			}
		}

		public double Cost
		{
			get
			{
				return fCost;
			}
			set
			{
				fCost = value;
			}
		}

		DateTime dActualReceivedDate;
		public DateTime ActualReceivedDate
		{
			get
			{
				return dActualReceivedDate;
			}
			set
			{
				dActualReceivedDate = value;
			}
		}

		DateTime dLastReceivedDate;

		public DateTime LastReceivedDate
		{
			get
			{
				return dLastReceivedDate;
			}
			set
			{
				dLastReceivedDate = value;
			}
		}
	}
	#endregion

	#region PurchasePartViewList ArrayList
	public class PurchasePartViewList : System.Collections.ArrayList
	{
		/// <summary>
		/// Hides ArrayList's object indexer with a typed one. The getter casts, so an element added
		/// through the untyped Add(object) that is not a PurchasePartView throws
		/// InvalidCastException when read here.
		/// </summary>
		new public PurchasePartView this[int indexin]
		{
			get
			{
				return (PurchasePartView)base[indexin];
			}
			set
			{
				base[indexin] = value;
			}
		}
		public override void Sort() 
		{
			Sort(new HistoryEntryComparer()); 
		}
	}
	#endregion

	#region HistoryEntry Class
	/// <summary>
	/// One logged event with its author and machine. UserID and MachineID are Guids that default to
	/// Guid.Empty, while UserName and MachineName hold names separately; nothing keeps each ID and
	/// name pair in step.
	/// </summary>
	public class HistoryEntry
	{
		private string sTitle;
		private string sMessage;
		private DateTime dtDateEntered;
		private Guid gUserID;
		private Guid gMachineID;
		private string sUserName;
		private HistorySources hsHistorySource;
		private string sMachineName;
		public string MachineName
		{
			get
			{
				return sMachineName;
			}
			set
			{
				sMachineName = value;
			}
		}
		public string Title
		{
			get
			{
				return sTitle;
			}
			set
			{
				sTitle = value;
			}
		}
		public string Message
		{
			get
			{
				return sMessage;
			}
			set
			{
				sMessage = value;
			}
		}
		public DateTime DateEntered
		{
			get
			{
				return dtDateEntered;
			}
			set
			{
				dtDateEntered = value;
			}
		}

		public Guid UserID
		{
			get
			{
				return gUserID;
			}
			set
			{
				gUserID = value;
			}
		}

		public Guid MachineID
		{
			get
			{
				return gMachineID;
			}
			set
			{
				gMachineID = value;
			}
		}

		public string UserName
		{
			get
			{
				return sUserName;
			}
			set
			{
				sUserName = value;
			}
		}

		public HistorySources Source
		{
			get
			{
				return hsHistorySource;
			}
			set
			{
				hsHistorySource = value;
			}
		}
	}
	#endregion

	#region HistoryEntryList ArrayList
	public class HistoryEntryList : System.Collections.ArrayList
	{
		/// <summary>
		/// Typed indexer over the base list. Reading casts each element to HistoryEntry, so
		/// anything else stored through the base Add(object) throws InvalidCastException here.
		/// </summary>
		new public HistoryEntry this[int indexin]
		{
			get
			{
				return (HistoryEntry)base[indexin];
			}
			set
			{
				base[indexin] = value;
			}
		}

		/// <summary>
		/// Lets callers sort with no arguments and get oldest-first order by DateEntered.
		/// ArrayList.Sort is not stable, so entries with equal DateEntered may come out in either
		/// order.
		/// </summary>
		public override void Sort() 
		{ 
			Sort(new HistoryEntryComparer()); 
		}

	}

	#endregion

	#region HistoryEntryComparer
	public class HistoryEntryComparer : System.Collections.IComparer
	{
		/// <summary>
		/// Returns a negative number, zero or a positive number per DateTime.Compare, giving
		/// ascending date order. Both arguments must be non-null HistoryEntry objects: the casts
		/// throw InvalidCastException for other types, and a null throws NullReferenceException
		/// when DateEntered is read. Only tick values are compared, so DateTimeKind is ignored. For
		/// example, a local and a UTC entry are ordered by raw ticks regardless of their kinds.
		/// </summary>
		public int Compare(Object obj1, Object obj2) 
		{ 
			HistoryEntry oEntry1 = (HistoryEntry)obj1;
			HistoryEntry oEntry2 = (HistoryEntry)obj2;

			return DateTime.Compare(oEntry1.DateEntered, oEntry2.DateEntered);
		}

	}
	#endregion
}
