/*
 * Carries an authentication token out and an authentication status back across a remoting call,
 * using call context on this side and transport headers on the wire. Before a request leaves, a
 * long stored under the "Token" call-context key is written as text into header "T". When the
 * response returns, header "S" is parsed as an int, cast to RemotedDataAccessAuthStatus and stored
 * in call context.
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

namespace WeltaRia
{
	public class AuthenticationClientSink : BaseCustomSink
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
			if (CallContext.GetData("Token") != null)
			{
				long myValue = (long)CallContext.GetData("Token");
				headers["T"] = myValue.ToString();
			}
		}

		protected override void ProcessResponse(
			IMessage message, 
			ITransportHeaders headers, 
			ref Stream stream,
			Object state)
		{
			if (headers["S"] != null)
			{
				IDataAccess.RemotedDataAccessAuthStatus myStatus = (IDataAccess.RemotedDataAccessAuthStatus)Convert.ToInt32((String)headers["S"]);
				CallContext.SetData("RemotedDataAccessAuthStatus", myStatus);
			}
			else
			{
				// A reply without "S" is treated as a failed login, so callers always find a
				// status after a call.
				CallContext.SetData("RemotedDataAccessAuthStatus", IDataAccess.RemotedDataAccessAuthStatus.IncorrectCredentials);
			}
		}

		#endregion
	}
}
