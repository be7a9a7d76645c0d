using System;

namespace ZALDETIA.MessageManagement
{
	/// <summary>
	/// Default state is success with no info; the parsers set fReturn false first.
	/// </summary>
	public class MessagingReturnStatus
	{
		// Represents the state of a sended message to the Remote Server
		// fReturn : Represent if the server successfully process the operation
		// sAdditionalInfo: Additional information about the completion of a server operation
		// ex: "Object not found.



		public bool fReturn;
		/// <summary>
		/// Set when the server replied with a non-pass status whose text is meant for the user.
		/// </summary>
		public bool fDisplayMessage ;
		public bool fHasValidXML;
		public string sAdditionalInfo;

		public MessagingReturnStatus()
		{
			this.fReturn = true ;
			this.sAdditionalInfo = "";
			this.fHasValidXML = false;
			this.fDisplayMessage = false ;
		}
	}
}
