/*
 * Exception types for the custom sinks. CustomSinkException is a serializable RemotingException
 * with the standard constructors, and ExcludeMeException carries a flag read through
 * ExcludeMePermanently.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Runtime.Remoting;

namespace ZALDETIA.RemoteDataAccessSQL.CustomSinks
{
	[Serializable]
	public class CustomSinkException : RemotingException {
		public CustomSinkException() {}

		public CustomSinkException(string message) : base(message) {}

		protected CustomSinkException(SerializationInfo info, StreamingContext context)
			: base(info, context) {}

		public CustomSinkException(string message, Exception innerException)
			: base(message, innerException) {}
	}

	public class ExcludeMeException : System.Exception
	{
		public ExcludeMeException()
		{
		}
		public ExcludeMeException(bool excludeMePermanently)
		{
			this.excludeMePermanently = excludeMePermanently;
		}

		/// <summary>
		/// Stays false unless the bool constructor is used, so the parameterless form means not
		/// permanent.
		/// </summary>
		private bool	excludeMePermanently	= false;
		public bool ExcludeMePermanently
		{
			get { return excludeMePermanently; }
		}
	}
}
