/*
 * A separate exception type that callers can catch on its own; each constructor passes message and
 * inner exception unchanged to Exception.
 */
using System;
using System.Xml.Serialization;
using CommonLibrary;

namespace PrineDex
{
	public class EDIParseException : Exception
	{
		public EDIParseException()
		{
		}

		public EDIParseException(string message)
			: base(message)
		{
		}

		public EDIParseException(string message, Exception inner)
			: base(message, inner)
		{
		}
	}
}
