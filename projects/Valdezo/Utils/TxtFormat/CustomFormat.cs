// Text helpers for data point labels and range strings.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Utils.TxtFormat
{
	public class CustomFormat
	{
		/// <summary>Label text as drawn: the two-character escape "\n" becomes a line break.</summary>
		public static string ToString(string text)
		{
			if (text == null) return string.Empty;
			return text.Replace("\\n", "\n");
		}

		/// <summary>Splits a range list such as "1-3,4,5" into its words ("1-3", "4", "5").</summary>
		public static string[] FindRangeWord(string input)
		{
			if (input == null) return new string[0];
			ArrayList words = new ArrayList();
			foreach (string w in input.Split(',', ';', ' '))
				if (w.Trim().Length > 0) words.Add(w.Trim());
			return (string[])words.ToArray(typeof(string));
		}
	}
}
