/*
 * Turns an exception and its chain of inner exceptions into a multi-line text report, and reads or
 * writes whole text files. The ref overload recurses down InnerException, appending one block per
 * exception and sharing a depth counter across the calls. The single-argument overload starts that
 * counter at zero.
 */
using System;
using System.IO;
using System.Text;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// Common helper functions for error messages and files.
	/// </summary>
	internal class CommonFunctions
	{
		/// <summary>
		/// Caps the blocks written: starting at zero, a chain of seven nested exceptions yields
		/// only the first five blocks.
		/// </summary>
		private const int MaxErrorDepth = 5;

		public static string CreateErrorMessage ( Exception Error, ref int CurrentDepth )
		{
			StringBuilder ErrorMessage = new StringBuilder ();

			// A null exception, or a counter already at the cap, contributes an empty string,
			// which ends the recursion.
			if ( ( Error != null ) && ( CurrentDepth < MaxErrorDepth ) )
			{
				ErrorMessage.Append ( "Error Message : " + Error.Message );
				ErrorMessage.Append ( Environment.NewLine );
				ErrorMessage.Append ( "Error Source : " + Error.Source );
				ErrorMessage.Append ( Environment.NewLine );
				ErrorMessage.Append ( "Error Type : " + Error.GetType ().ToString () );
				ErrorMessage.Append ( Environment.NewLine );
				ErrorMessage.Append ( "Error Stack Trace : " + Error.StackTrace );
				ErrorMessage.Append ( Environment.NewLine );
				ErrorMessage.Append ( Environment.NewLine );

				// Incremented before recursing, so the caller's variable ends holding the number
				// of blocks written.
				CurrentDepth++;
				ErrorMessage.Append ( CreateErrorMessage ( Error.InnerException, ref CurrentDepth ) );
			}

			return ErrorMessage.ToString ();
		}

		public static string CreateErrorMessage ( Exception Error )
		{
			int Temp = 0;
			return CreateErrorMessage ( Error, ref Temp );
		}

        public static string ReadFile(string FileName)
        {
            string S = "";
            StreamReader Rdr = new StreamReader(FileName);
            try
            {
                S = Rdr.ReadToEnd();
            }
            finally
            {
                Rdr.Close();
            }
            return S;
        }

        public static void WriteFile(string FileName, string Data)
        {
            StreamWriter Wtr = new StreamWriter(FileName, false);
            try
            {
                Wtr.Write(Data);
            }
            finally
            {
                Wtr.Close();
            }
        }
	}
}
