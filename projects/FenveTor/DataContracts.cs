/*
 * Defines the request and response shapes exchanged by the service operations in
 * AlveVioWebService. Each input type carries one call's arguments, and each response type derives
 * from ServiceReturnCodeWrapper, so every reply carries a return code and an optional detail
 * string. All types share one data contract namespace, so a type's name and that namespace
 * together fix its identity on the wire. Some input types use public fields set through a
 * constructor, others settable properties; both kinds are serialized because they are marked as
 * data members.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using WeltaRia.WebCommon;

namespace FenveTor
{
	/// <summary>
	/// Base of every response type. The service sets ServiceReturnCode on every path but fills
	/// ReturnCodeDetails only on some failure paths, so the details are usually null on success.
	/// </summary>
	[DataContract(Namespace = "http://melvinia.com/types")]
	public class ServiceReturnCodeWrapper
	{
		[DataMember]
		public ReturnCodes ServiceReturnCode { get; set; }

		/// <summary>
		/// Holds an exception's full ToString text or only its Message, depending on the operation,
		/// or a fixed sentence for a rejected input.
		/// </summary>
		[DataMember]
		public string ReturnCodeDetails { get; set; }
	}

	#region ProcessQueue
	[DataContract(Namespace = "http://melvinia.com/types")]
	public class DeleteProcessQueueParameters
	{
		[DataMember]
		public Guid ID { get; set; }
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class DeleteProcessQueueResponse : ServiceReturnCodeWrapper
	{

	}

	/// <summary>
	/// ID is the queue entry's own key and QuoteID the quote it refers to;
	/// DeleteProcessQueueParameters later removes the entry by that same ID, not by quote.
	/// </summary>
	[DataContract(Namespace = "http://melvinia.com/types")]
	public class InsertIntoProcessQueueParameters
	{
		[DataMember]
		public Guid ID { get; set; }

		[DataMember]
		public Guid QuoteID { get; set; }
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class InsertIntoProcessQueueResponse : ServiceReturnCodeWrapper
	{

	}
	#endregion //ProcessQueue

	/// <summary>
	/// These paging, sorting and filter values are passed unchanged, along with the user's licensed
	/// clients, to the quote task query; nothing here checks StartIndex or PageLength ranges.
	/// </summary>
	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetQuoteTasksForUserParameters
	{
		[DataMember]
		public Guid UserID { get; set; }
		[DataMember]
		public bool Manufacturer { get; set; }
		[DataMember]
		public List<int> GroupIDs { get; set; }
		[DataMember]
		public bool ShowInactive { get; set; }
		[DataMember]
		public bool ShowFinished { get; set; }
		[DataMember]
		public int StartIndex { get; set; }	
		[DataMember]
		public int PageLength { get; set; }	
		[DataMember]
		public string SortOption { get; set; }
		[DataMember]
		public List<string> CustomFields { get; set; }	
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetQuoteTasksForUserResponse : ServiceReturnCodeWrapper
	{
		[DataMember]
		public PrineDex.CALRILINQuoteTaskList QuoteTasks { get; set; }

		/// <summary>
		/// On the service side an error response still carries an empty list rather than null; the
		/// data contract serializer does not run this constructor when a client deserializes the
		/// response.
		/// </summary>
		public GetQuoteTasksForUserResponse()
		{
			QuoteTasks = new PrineDex.CALRILINQuoteTaskList();
		}
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetWorkflowParameters
	{
		[DataMember]
		public int WorkflowID;

		/// <summary>
		/// The data contract serializer creates instances without calling any constructor, so
		/// having no parameterless constructor does not stop this type from being deserialized.
		/// </summary>
		public GetWorkflowParameters(int workflowID)
		{
			WorkflowID = workflowID;
		}
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class UpdateWFTriggersParameters
	{
		[DataMember]
		public Guid QuoteID;

		/// <summary>
		/// An opaque string passed through to the data layer unchanged.
		/// </summary>
		[DataMember]
		public string Triggers;

		public UpdateWFTriggersParameters(Guid quoteID, string triggers)
		{
			QuoteID = quoteID;
			Triggers = triggers;
		}
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class UpdateWFTriggersResponse : ServiceReturnCodeWrapper
	{

	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetClientPrepayStatusParameters
	{
		[DataMember]
		public Guid ClientID;

		public GetClientPrepayStatusParameters(Guid clientID)
		{
			ClientID = clientID;
		}
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetClientPrepayStatusResponse : ServiceReturnCodeWrapper
	{
		[DataMember]
		public bool PrepayStatusResult { get; set; }
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetWorkflowResponse : ServiceReturnCodeWrapper
	{
		[DataMember]
		public string WorkflowTemplateString { get; set; }
	}
	
	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetDeliveryZoneResponse : ServiceReturnCodeWrapper
	{
		[DataMember]
		public List<PrineDex.ClientDeliveryZone> ClientDeliveryZones { get; set; }

		/// <summary>
		/// Filled from the server zone's base offset, which leaves out any daylight saving
		/// adjustment.
		/// </summary>
		[DataMember]
		public TimeSpan ServerTimeZoneUtcOffset { get; set; }

		[DataMember]
		public String ClientIntegrationID { get; set; }
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class GetDeliveryZoneInputParam
	{
		[DataMember]
		public Guid ClientShipAddressID { get; set; }

		/// <summary>
		/// Handed to the lookup by reference, so the response's ClientIntegrationID may differ from
		/// the value sent here.
		/// </summary>
		[DataMember]
		public String ClientIntegrationID { get; set; }

		[DataMember]
		public Guid UserId { get; set;}
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class LastUpdateCheckInputParam
	{
		[DataMember]
		public Guid UserId {get; set;}
		[DataMember]
		public String ClientIntegrationId { get; set; }
	}

	[DataContract(Namespace = "http://melvinia.com/types")]
	public class SetLastUpdateCheckResponse : ServiceReturnCodeWrapper
	{

	}
	[DataContract(Namespace = "http://melvinia.com/types")]
	public class SetConfirmedDeliveryDateParameters
	{
		[DataMember]
		public Guid QuoteId { get; set; }

		/// <summary>
		/// A string rather than a DateTime; the service rejects only null and writes any other
		/// value as-is into the quote header XML.
		/// </summary>
		[DataMember]
		public String ConfirmedDeliveryDate { get; set; }

	}
}
