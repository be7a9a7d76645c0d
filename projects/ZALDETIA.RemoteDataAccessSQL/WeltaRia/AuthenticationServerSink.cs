/*
 * Server-side counterpart of the token and status exchange. The request header "T" is parsed as a
 * long and stored as "Token" in call context. On the way out, any status left under
 * "RemotedDataAccessAuthStatus" is written to header "S" as its integer value.
 */
using System;
using System.Data;
using System.IO;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Lifetime;
using System.Runtime.Serialization.Formatters;
using TormeVex;
using System.Data.SqlClient;
using System.Runtime.Caching;

namespace WeltaRia
{
	public class AuthenticationServerSink : BaseCustomSink
	{
		#region Constructors


		#endregion


		#region Properties


		#endregion


		#region Methods


		#endregion


		#region Overriden Methods

		protected override void ProcessRequest(
			ref IMessage message, 
			ITransportHeaders headers, 
			ref Stream stream,
			ref Object state)
		{
			if (headers["T"] != null)
			{
				long myValue = Convert.ToInt64((String)headers["T"]);
				CallContext.SetData("Token", myValue);
			}
			else
			{
				// A missing header stores -1, so the key always holds a long after this step; a
				// header that is not numeric makes Convert throw instead.
				CallContext.SetData("Token", Convert.ToInt64(-1));
			}
		}

		protected override void ProcessResponse(
			IMessage message, 
			ITransportHeaders headers, 
			ref Stream stream,
			Object state)
		{
			if (CallContext.GetData("RemotedDataAccessAuthStatus") != null)
			{
				IDataAccess.RemotedDataAccessAuthStatus myStatus = (IDataAccess.RemotedDataAccessAuthStatus)CallContext.GetData("RemotedDataAccessAuthStatus");
				headers["S"] = Convert.ToInt32(myStatus).ToString();
			}
		}

		#endregion

	}
}
