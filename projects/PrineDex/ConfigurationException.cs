/*
 * A separate exception type that callers can catch on its own; each constructor passes message and
 * inner exception unchanged to Exception.
 */
using System;
using System.Xml.Serialization;
using CommonLibrary;

namespace PrineDex
{
	public class ConfigurationException : Exception
	{
		public ConfigurationException()
		{
		}

		public ConfigurationException(string message)
			: base(message)
		{
		}

		public ConfigurationException(string message, Exception inner)
			: base(message, inner)
		{
		}
	}
}
