/*
 * Parses the scheduler's command-line arguments into login data for AlternateCalnovioLoginProcess,
 * keeping the raw array beside the parsed values.
 */
using System;
using TormeVex.Credentials;

namespace ZALDETIA.SchedulerNET
{
	public class AlternateMPLoginProcessData
	{
		/// <summary>
		/// Positions are fixed: user name at 0, password at 1, and at 3 the flag, which must equal
		/// SkipAutoloader exactly in case; index 2 is never read.
		/// </summary>
		public AlternateMPLoginProcessData(string[] args)
		{
			OriginalArgs = args;
			UserName = GetArgsAt(args, 0);
			Password = GetArgsAt(args, 1);
			SkipAutoloader = GetArgsAt(args, 3) == "SkipAutoloader";
			AuthorizationServer = GetAuthServer(args);
		}

		public static string GetArgsAt(string[] args, int index)
		{
			if (args.Length <= index)
				return string.Empty;
			if (args[index].Length == 0)
				return string.Empty;
			return args[index];
		}

		/// <summary>
		/// Returns the trimmed, lowercased text after the parameter name from the first matching
		/// argument, or null when none matches.
		/// </summary>
		public static string GetAuthServer(string[] args)
		{
			foreach (string arg in args)
			{
				if (arg.Trim().ToLower().StartsWith(NamedPipesCredentialsExchangeServer.CommandLineParamName))
				{
					return arg.Trim().ToLower().Substring(NamedPipesCredentialsExchangeServer.CommandLineParamName.Length);
				}
			}
			return null;
		}

		public string[] OriginalArgs { get; set; }
		public string UserName { get; set; }
		public string Password { get; set; }
		public bool SkipAutoloader { get; set; }
		public string AuthorizationServer { get; set; }
	}
}
